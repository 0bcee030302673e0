/*
 * Stands in for outside libraries that the bridge names only in using lines (agree, EpsonStatusAPI,
 * EscPOS, MQ, POSDLL). Nothing is used from them, so each namespace holds one empty placeholder
 * type that lets the using lines compile.
 */
namespace agree { internal static class Placeholder { } }
namespace EpsonStatusAPI { internal static class Placeholder { } }
namespace EscPOS { internal static class Placeholder { } }
namespace MQ { internal static class Placeholder { } }
namespace POSDLL { internal static class Placeholder { } }
