/*
 * Defines the node types of a print-layout schema and the single schema object that maps tag names
 * to factories for them. Each node class derives from SchemaBase, exposes typed properties over
 * private fields, and overrides Persist to bind those fields to named attributes on an
 * IPersistAttributes stream. PrintItem holds a rectangle that its subclasses pick up by calling
 * base.Persist, and FixedPage and FlowPage do the same to reach Page's shift limit. Schema builds
 * one QuickerSchema, which combines a validator from the executing assembly with a RegisterNodes
 * callback that registers seven tags, and every node's Schema property returns that shared
 * instance.
 */
using System.Reflection;

using BraveRia.Validator;

namespace BraveRia.Schema.Print
{
    /// <summary>
    /// Common base for every node here; its only job is to point each node at the shared print
    /// schema, so subclasses need not repeat that override.
    /// </summary>
    public abstract class SchemaBase : Base
    {
        protected SchemaBase(Base parent) : base(parent) { }

        public override ISchema Schema
        {
            get
            {
                return BraveRia.Schema.Print.Schema.Instance;
            }
        }
    }

    /// <summary>
    /// Base for positioned items: it holds a rectangle that Header, Image, FixedControl and
    /// FlowControl inherit. It has no CreateNode and is not registered, so its own tag is never
    /// used to build a node.
    /// </summary>
    public class PrintItem : SchemaBase
    {
        /// <summary>
        /// Each class keeps its own private s_tag. Static fields are not virtual, so the Tag
        /// override in each subclass is what makes an instance report its own tag rather than this
        /// one.
        /// </summary>
        private static string s_tag = "printitem";

        public PrintItem(Base parent) : base(parent) { }


        public override string Tag
        {
            get
            {
                return s_tag;
            }
        }


        /// <summary>
        /// Unsigned, so a position or size can never be negative; all four start at 0.
        /// </summary>
        private uint m_left;
        private uint m_top;
        private uint m_width;
        private uint m_height;


        public uint Left
        {
            get
            {
                return m_left;
            }
            set
            {
                m_left = value;
            }
        }
        public uint Top
        {
            get
            {
                return m_top;
            }
            set
            {
                m_top = value;
            }
        }
        public uint Width
        {
            get
            {
                return m_width;
            }
            set
            {
                m_width = value;
            }
        }
        public uint Height
        {
            get
            {
                return m_height;
            }
            set
            {
                m_height = value;
            }
        }


        /// <summary>
        /// Left and Top are written under the attribute names "x" and "y". Each field is passed by
        /// ref, so the stream may assign it, and 0 is the default argument for all four.
        /// </summary>
        protected override void Persist(IPersistAttributes stream, IMsgSink msgSink)
        {

            stream.Persist(this, "x", ref m_left, 0);
            stream.Persist(this, "y", ref m_top, 0);
            stream.Persist(this, "width", ref m_width, 0);
            stream.Persist(this, "height", ref m_height, 0);
        }
    }

    /// <summary>
    /// Positioned control with an id and a flow direction. It is registered under "fixedcontrol".
    /// </summary>
    public class FixedControl : PrintItem
    {
        private static string s_tag = "fixedcontrol";

        public FixedControl(Base parent) : base(parent) { }

        /// <summary>
        /// Node Creator
        /// </summary>
        static public FixedControl CreateNode(Base parent)
        {
            return new FixedControl(parent);
        }

        public static string StaticTag
        {
            get
            {
                return s_tag;
            }
        }

        public override string Tag
        {
            get
            {
                return s_tag;
            }
        }


        /// <summary>
        /// The numbers here are what m_flow stores. CFlowValues pairs each one with its attribute
        /// text.
        /// </summary>
        public enum EnumFlow
        {
            Vertical = 0x00,
            Horizontal = 0x01,
        }


        /// <summary>
        /// One lookup table shared by every FixedControl. Persist uses it to convert between
        /// "vertical"/"horizontal" and the stored number.
        /// </summary>
        private static CFlowValues s_flow = new CFlowValues();
        private class CFlowValues : ValidUInt32StringPairs
        {
            public CFlowValues()
            {
                this.Add((uint)EnumFlow.Vertical, "vertical");
                this.Add((uint)EnumFlow.Horizontal, "horizontal");
            }
        }


        private uint m_hid;
        /// <summary>
        /// Starts at 0, which is Vertical.
        /// </summary>
        private uint m_flow;


        public uint Hid
        {
            get
            {
                return m_hid;
            }
            set
            {
                m_hid = value;
            }
        }
        /// <summary>
        /// The cast does no range check, so the property reports whatever number m_flow holds.
        /// </summary>
        public FixedControl.EnumFlow Flow
        {
            get
            {
                return (FixedControl.EnumFlow)m_flow;
            }
            set
            {
                m_flow = (uint)value;
            }
        }


        /// <summary>
        /// The id goes under an attribute named by Tag, so for this class it is "fixedcontrol".
        /// Then flow goes through the s_flow table, and last comes the inherited rectangle through
        /// PrintItem.Persist.
        /// </summary>
        protected override void Persist(IPersistAttributes stream, IMsgSink msgSink)
        {
            stream.Persist(this, this.Tag, ref m_hid, 0);
            stream.Persist(this, "flow", s_flow, ref m_flow, 0);

            base.Persist(stream, msgSink);
        }
    }

    /// <summary>
    /// Base for FixedPage and FlowPage. Like PrintItem it is not registered, so only its subclasses
    /// are created by tag.
    /// </summary>
    public class Page : SchemaBase
    {
        private static string s_tag = "page";

        public Page(Base parent) : base(parent) { }


        public override string Tag
        {
            get
            {
                return s_tag;
            }
        }


        private uint m_maxshifts;


        public uint MaxShiftsPerPage
        {
            get
            {
                return m_maxshifts;
            }
            set
            {
                m_maxshifts = value;
            }
        }


        /// <summary>
        /// Page writes only this one attribute. Both subclasses delegate here and add none of their
        /// own.
        /// </summary>
        protected override void Persist(IPersistAttributes stream, IMsgSink msgSink)
        {

            stream.Persist(this, "maxshiftsperpage", ref m_maxshifts, 0);
        }
    }

    /// <summary>
    /// Differs from Page only in its tag and factory, and is registered under "fixedpage".
    /// </summary>
    public class FixedPage : Page
    {
        private static string s_tag = "fixedpage";

        public FixedPage(Base parent) : base(parent) { }

        /// <summary>
        /// Node Creator
        /// </summary>
        static public FixedPage CreateNode(Base parent)
        {
            return new FixedPage(parent);
        }

        public static string StaticTag
        {
            get
            {
                return s_tag;
            }
        }

        public override string Tag
        {
            get
            {
                return s_tag;
            }
        }


        /// <summary>
        /// Forwards to Page.Persist, so a fixed page carries just "maxshiftsperpage".
        /// </summary>
        protected override void Persist(IPersistAttributes stream, IMsgSink msgSink)
        {
            base.Persist(stream, msgSink);
        }
    }

    /// <summary>
    /// Same shape as FixedControl, but it has its own EnumFlow and table. The two enums are
    /// distinct types, so moving a value between them needs a cast.
    /// </summary>
    public class FlowControl : PrintItem
    {
        private static string s_tag = "flowcontrol";

        public FlowControl(Base parent) : base(parent) { }

        /// <summary>
        /// Node Creator
        /// </summary>
        static public FlowControl CreateNode(Base parent)
        {
            return new FlowControl(parent);
        }

        public static string StaticTag
        {
            get
            {
                return s_tag;
            }
        }

        public override string Tag
        {
            get
            {
                return s_tag;
            }
        }


        /// <summary>
        /// Same numbering as FixedControl.EnumFlow: 0 is vertical and 1 is horizontal.
        /// </summary>
        public enum EnumFlow
        {
            Vertical = 0x00,
            Horizontal = 0x01,
        }


        private static CFlowValues s_flow = new CFlowValues();
        private class CFlowValues : ValidUInt32StringPairs
        {
            public CFlowValues()
            {
                this.Add((uint)EnumFlow.Vertical, "vertical");
                this.Add((uint)EnumFlow.Horizontal, "horizontal");
            }
        }


        private uint m_hid;
        private uint m_flow;


        public uint Hid
        {
            get
            {
                return m_hid;
            }
            set
            {
                m_hid = value;
            }
        }
        public FlowControl.EnumFlow Flow
        {
            get
            {
                return (FlowControl.EnumFlow)m_flow;
            }
            set
            {
                m_flow = (uint)value;
            }
        }


        protected override void Persist(IPersistAttributes stream, IMsgSink msgSink)
        {
            // Because the attribute name comes from Tag, the id here is stored as "flowcontrol".
            // The flow attribute and the rectangle follow, in the same order as FixedControl.
            stream.Persist(this, this.Tag, ref m_hid, 0);
            stream.Persist(this, "flow", s_flow, ref m_flow, 0);

            base.Persist(stream, msgSink);
        }
    }

    /// <summary>
    /// Registered under "flowpage". Its persisted content comes entirely from Page.
    /// </summary>
    public class FlowPage : Page
    {
        private static string s_tag = "flowpage";

        public FlowPage(Base parent) : base(parent) { }

        /// <summary>
        /// Node Creator
        /// </summary>
        static public FlowPage CreateNode(Base parent)
        {
            return new FlowPage(parent);
        }

        public static string StaticTag
        {
            get
            {
                return s_tag;
            }
        }

        public override string Tag
        {
            get
            {
                return s_tag;
            }
        }


        protected override void Persist(IPersistAttributes stream, IMsgSink msgSink)
        {
            base.Persist(stream, msgSink);
        }
    }

    /// <summary>
    /// Item that carries two font settings, one for device text and one for profile text.
    /// </summary>
    public class Header : PrintItem
    {
        private static string s_tag = "header";

        public Header(Base parent) : base(parent) { }

        /// <summary>
        /// Node Creator
        /// </summary>
        static public Header CreateNode(Base parent)
        {
            return new Header(parent);
        }

        public static string StaticTag
        {
            get
            {
                return s_tag;
            }
        }

        public override string Tag
        {
            get
            {
                return s_tag;
            }
        }


        /// <summary>
        /// These initializers give a new Header Arial at 18 and Arial at 14. The defaults passed to
        /// Persist ("" and 0) are separate values.
        /// </summary>
        private string m_devicefont = "Arial";
        private uint m_devicesize = 18;
        private string m_profilefont = "Arial";
        private uint m_profilesize = 14;


        public string DeviceFont
        {
            get
            {
                return m_devicefont;
            }
            set
            {
                m_devicefont = value;
            }
        }
        public uint DeviceFontSize
        {
            get
            {
                return m_devicesize;
            }
            set
            {
                m_devicesize = value;
            }
        }
        public string ProfileFont
        {
            get
            {
                return m_profilefont;
            }
            set
            {
                m_profilefont = value;
            }
        }
        public uint ProfileFontSize
        {
            get
            {
                return m_profilesize;
            }
            set
            {
                m_profilesize = value;
            }
        }


        /// <summary>
        /// Unlike the controls, Header persists the inherited rectangle first and its font
        /// attributes after it.
        /// </summary>
        protected override void Persist(IPersistAttributes stream, IMsgSink msgSink)
        {
            base.Persist(stream, msgSink);

            stream.Persist(this, "devicefont", ref m_devicefont, "");
            stream.Persist(this, "devicefontsize", ref m_devicesize, 0);
            stream.Persist(this, "profilefont", ref m_profilefont, "");
            stream.Persist(this, "profilefontsize", ref m_profilesize, 0);
        }
    }

    /// <summary>
    /// Positioned item that refers to an image by a numeric id.
    /// </summary>
    public class Image : PrintItem
    {
        private static string s_tag = "image";

        public Image(Base parent) : base(parent) { }

        /// <summary>
        /// Node Creator
        /// </summary>
        static public Image CreateNode(Base parent)
        {
            return new Image(parent);
        }

        public static string StaticTag
        {
            get
            {
                return s_tag;
            }
        }

        public override string Tag
        {
            get
            {
                return s_tag;
            }
        }


        /// <summary>
        /// Exposed as ResourceId but persisted under the attribute named by Tag, that is "image".
        /// </summary>
        private uint m_image;


        public uint ResourceId
        {
            get
            {
                return m_image;
            }
            set
            {
                m_image = value;
            }
        }


        protected override void Persist(IPersistAttributes stream, IMsgSink msgSink)
        {
            // The image id is handled before the rectangle, the same order FixedControl and
            // FlowControl use.
            stream.Persist(this, this.Tag, ref m_image, 0);

            base.Persist(stream, msgSink);
        }
    }

    /// <summary>
    /// Registered under "print". It carries no attributes of its own.
    /// </summary>
    public class Print : SchemaBase
    {
        private static string s_tag = "print";

        public Print(Base parent) : base(parent) { }

        /// <summary>
        /// Node Creator
        /// </summary>
        static public Print CreateNode(Base parent)
        {
            return new Print(parent);
        }

        public static string StaticTag
        {
            get
            {
                return s_tag;
            }
        }

        public override string Tag
        {
            get
            {
                return s_tag;
            }
        }


        /// <summary>
        /// Empty body: nothing is persisted for this node, and PrintItem's rectangle does not apply
        /// because Print derives from SchemaBase.
        /// </summary>
        protected override void Persist(IPersistAttributes stream, IMsgSink msgSink)
        {
        }
    }

    /// <summary>
    /// Holder for the schema singleton. The private constructor blocks instances, so it is reached
    /// only through Instance.
    /// </summary>
    public sealed class Schema
    {
        private Schema()
        {
        }

        /// <summary>
        /// Returns the same QuickerSchema object on every call; it is built once when the static
        /// field is initialized.
        /// </summary>
        public static ISchema Instance
        {
            get
            {
                return s;
            }
        }

        /// <summary>
        /// Binds each tag string to a static factory that takes the parent node. Only the seven
        /// concrete classes are listed, so "printitem" and "page" have no factory. The method is
        /// handed to the QuickerSchema constructor, and when it runs is up to QuickerSchema.
        /// </summary>
        private static void RegisterNodes(QuickerSchema sc)
        {
            sc.Register(Print.StaticTag, Print.CreateNode);
            sc.Register(FixedPage.StaticTag, FixedPage.CreateNode);
            sc.Register(FlowPage.StaticTag, FlowPage.CreateNode);
            sc.Register(Header.StaticTag, Header.CreateNode);
            sc.Register(Image.StaticTag, Image.CreateNode);
            sc.Register(FixedControl.StaticTag, FixedControl.CreateNode);
            sc.Register(FlowControl.StaticTag, FlowControl.CreateNode);
        }

        /// <summary>
        /// Initialized once, before Instance first returns it. The validator gets the assembly
        /// holding this code and the name "schema_print.pr0", and RegisterNodes supplies the
        /// tag-to-factory table.
        /// </summary>
        private static readonly QuickerSchema s =
            new QuickerSchema(new ValidatorInContext(System.Reflection.Assembly.GetExecutingAssembly(), "schema_print.pr0"), RegisterNodes);
    }
}
