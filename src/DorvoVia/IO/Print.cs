/*
 * Writes a label and one value to Java's standard output, joined by one space. Each overload wraps
 * System.out in a new PrintStream and builds the text with a java.lang.StringBuilder. The finished
 * string goes to println or, in the printf overloads, to print, which adds no line separator. The
 * methods share no state and can be called in any order.
 */
namespace DorvoVia.IO
{
    using System;
    using System.Runtime.CompilerServices;

    /// <summary>
    /// Extends the Java root class rather than System.Object, so instances are Java objects. The
    /// constructor does nothing and every method is static, so no instance is needed.
    /// </summary>
    public class Print : global::java.lang.Object
    {

        [MethodImpl(MethodImplOptions.NoInlining)]
        public Print()
        {
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Println(string str, int i)
        {
            // System.out is itself a PrintStream, which derives from FilterOutputStream, so the
            // cast holds. The new PrintStream passes its output on to that same stream.
            global::java.io.PrintStream printStream = new global::java.io.PrintStream(((global::java.io.FilterOutputStream)global::java.lang.System.@out));
            global::java.lang.StringBuilder stringBuilder1 = new global::java.lang.StringBuilder();
            // Java's append of a null string adds the four letters null, so a null label still
            // prints.
            global::java.lang.StringBuilder stringBuilder2 = stringBuilder1.append(str);
            const string local1 = " ";
            global::java.lang.StringBuilder stringBuilder3 = stringBuilder2.append(local1);
            int num = i;
            // Appending an int uses its decimal form, so Println("count", 3) produces "count 3".
            global::java.lang.StringBuilder stringBuilder4 = stringBuilder3.append(num);
            string local2 = stringBuilder4.toString();
            // println ends the text with the platform line separator.
            printStream.println(local2);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Println(string str, char ch)
        {
            // The char is widened to int here and narrowed back before appending.
            int num = ch;
            global::java.io.PrintStream printStream = new global::java.io.PrintStream(((global::java.io.FilterOutputStream)global::java.lang.System.@out));
            global::java.lang.StringBuilder stringBuilder1 = new global::java.lang.StringBuilder();
            global::java.lang.StringBuilder stringBuilder2 = stringBuilder1.append(str);
            const string local1 = " ";
            global::java.lang.StringBuilder stringBuilder3 = stringBuilder2.append(local1);
            // Casting back to char selects append(char), so 'A' adds the letter A rather than the
            // number 65.
            char local2 = (char)num;
            global::java.lang.StringBuilder stringBuilder4 = stringBuilder3.append(local2);
            string local3 = stringBuilder4.toString();
            printStream.println(local3);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Println(string str1, string str2)
        {
            global::java.io.PrintStream printStream = new global::java.io.PrintStream(((global::java.io.FilterOutputStream)global::java.lang.System.@out));
            global::java.lang.StringBuilder stringBuilder1 = new global::java.lang.StringBuilder();
            global::java.lang.StringBuilder stringBuilder2 = stringBuilder1.append(str1);
            const string local1 = " ";
            global::java.lang.StringBuilder stringBuilder3 = stringBuilder2.append(local1);
            string local2 = str2;
            // A null second string also appends as null, so Println("name", null) prints "name
            // null".
            global::java.lang.StringBuilder stringBuilder4 = stringBuilder3.append(local2);
            string local3 = stringBuilder4.toString();
            printStream.println(local3);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Println(string str, double d)
        {
            global::java.io.PrintStream printStream = new global::java.io.PrintStream(((global::java.io.FilterOutputStream)global::java.lang.System.@out));
            global::java.lang.StringBuilder stringBuilder1 = new global::java.lang.StringBuilder();
            global::java.lang.StringBuilder stringBuilder2 = stringBuilder1.append(str);
            const string local1 = " ";
            global::java.lang.StringBuilder stringBuilder3 = stringBuilder2.append(local1);
            double num = d;
            // Java's double text always shows a fractional part and switches to exponent form for
            // large values. For example, 2.0 appends as "2.0" and 1e7 as "1.0E7".
            global::java.lang.StringBuilder stringBuilder4 = stringBuilder3.append(num);
            string local2 = stringBuilder4.toString();
            printStream.println(local2);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void Println(string str, float f)
        {
            global::java.io.PrintStream printStream = new global::java.io.PrintStream(((global::java.io.FilterOutputStream)global::java.lang.System.@out));
            global::java.lang.StringBuilder stringBuilder1 = new global::java.lang.StringBuilder();
            global::java.lang.StringBuilder stringBuilder2 = stringBuilder1.append(str);
            const string local1 = " ";
            global::java.lang.StringBuilder stringBuilder3 = stringBuilder2.append(local1);
            float num = f;
            // append(float) uses Java's shortest float text, so 0.1f appends as "0.1".
            global::java.lang.StringBuilder stringBuilder4 = stringBuilder3.append(num);
            string local2 = stringBuilder4.toString();
            printStream.println(local2);
        }

        /// <summary>
        /// No format specifiers are read. The label is printed as given, followed by one space and
        /// the value.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void printf(string str, int i)
        {
            global::java.io.PrintStream printStream = new global::java.io.PrintStream(((global::java.io.FilterOutputStream)global::java.lang.System.@out));
            global::java.lang.StringBuilder stringBuilder1 = new global::java.lang.StringBuilder();
            global::java.lang.StringBuilder stringBuilder2 = stringBuilder1.append(str);
            const string local1 = " ";
            global::java.lang.StringBuilder stringBuilder3 = stringBuilder2.append(local1);
            int num = i;
            global::java.lang.StringBuilder stringBuilder4 = stringBuilder3.append(num);
            string local2 = stringBuilder4.toString();
            // print adds no line separator, so consecutive printf calls continue on the same line.
            // For example, printf("a", 1) then printf("b", 2) give "a 1b 2".
            printStream.print(local2);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void printf(string str, char ch)
        {
            int num = ch;
            global::java.io.PrintStream printStream = new global::java.io.PrintStream(((global::java.io.FilterOutputStream)global::java.lang.System.@out));
            global::java.lang.StringBuilder stringBuilder1 = new global::java.lang.StringBuilder();
            global::java.lang.StringBuilder stringBuilder2 = stringBuilder1.append(str);
            const string local1 = " ";
            global::java.lang.StringBuilder stringBuilder3 = stringBuilder2.append(local1);
            // As in the char overload of Println, the cast back to char makes the character itself
            // appear rather than its numeric code.
            char local2 = (char)num;
            global::java.lang.StringBuilder stringBuilder4 = stringBuilder3.append(local2);
            string local3 = stringBuilder4.toString();
            printStream.print(local3);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void printf(string str1, string str2)
        {
            global::java.io.PrintStream printStream = new global::java.io.PrintStream(((global::java.io.FilterOutputStream)global::java.lang.System.@out));
            global::java.lang.StringBuilder stringBuilder1 = new global::java.lang.StringBuilder();
            global::java.lang.StringBuilder stringBuilder2 = stringBuilder1.append(str1);
            const string local1 = " ";
            global::java.lang.StringBuilder stringBuilder3 = stringBuilder2.append(local1);
            string local2 = str2;
            global::java.lang.StringBuilder stringBuilder4 = stringBuilder3.append(local2);
            string local3 = stringBuilder4.toString();
            // As in the other printf overloads, the text stays on the current line; a following
            // Println adds the line break after its own text.
            printStream.print(local3);
        }
    }
}
