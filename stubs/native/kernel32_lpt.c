/*
 * Stands in for kernel32's CreateFile as LPTPrinter.cs calls it to open a parallel port such as
 * "LPT1". A port has no device here, so the environment variable named like the port (LPT1=/path)
 * names the file or device that receives the port's output; without it the name itself is opened as
 * a path. The file is opened for reading and writing (created when absent) and positioned at its end.
 * Mono's FileStream(IntPtr, FileAccess) only takes handles from Mono's own handle table, not plain
 * file descriptors, so under Mono the file is opened through the runtime's System.IO.MonoIO.Open
 * (reached with the embedding API); elsewhere the descriptor from open() is the handle.
 * Returns -1 (INVALID_HANDLE_VALUE) on failure.
 */
#include <dlfcn.h>
#include <fcntl.h>
#include <stdint.h>
#include <stdlib.h>

typedef void *(*get_corlib_fn)(void);
typedef void *(*class_from_name_fn)(void *image, const char *ns, const char *name);
typedef void *(*desc_new_fn)(const char *name, int include_namespace);
typedef void *(*desc_search_fn)(void *desc, void *klass);
typedef void *(*domain_get_fn)(void);
typedef void *(*string_new_fn)(void *domain, const char *text);
typedef void *(*runtime_invoke_fn)(void *method, void *obj, void **params, void **exc);
typedef void *(*object_unbox_fn)(void *obj);

static void *find_method(const char *signature)
{
    get_corlib_fn get_corlib = (get_corlib_fn)dlsym(RTLD_DEFAULT, "mono_get_corlib");
    class_from_name_fn class_from_name = (class_from_name_fn)dlsym(RTLD_DEFAULT, "mono_class_from_name");
    desc_new_fn desc_new = (desc_new_fn)dlsym(RTLD_DEFAULT, "mono_method_desc_new");
    desc_search_fn desc_search = (desc_search_fn)dlsym(RTLD_DEFAULT, "mono_method_desc_search_in_class");
    void *klass;

    if (!get_corlib || !class_from_name || !desc_new || !desc_search)
        return NULL;
    klass = class_from_name(get_corlib(), "System.IO", "MonoIO");
    return klass ? desc_search(desc_new(signature, 1), klass) : NULL;
}

static intptr_t mono_open(const char *path)
{
    domain_get_fn domain_get = (domain_get_fn)dlsym(RTLD_DEFAULT, "mono_domain_get");
    string_new_fn string_new = (string_new_fn)dlsym(RTLD_DEFAULT, "mono_string_new");
    runtime_invoke_fn invoke = (runtime_invoke_fn)dlsym(RTLD_DEFAULT, "mono_runtime_invoke");
    object_unbox_fn unbox = (object_unbox_fn)dlsym(RTLD_DEFAULT, "mono_object_unbox");
    void *open_method = find_method("System.IO.MonoIO:Open(string,System.IO.FileMode,System.IO.FileAccess,System.IO.FileShare,System.IO.FileOptions,System.IO.MonoIOError&)");
    void *seek_method = find_method("System.IO.MonoIO:Seek(intptr,long,System.IO.SeekOrigin,System.IO.MonoIOError&)");
    int mode = 4 /* OpenOrCreate */, access = 3 /* ReadWrite */, share = 3 /* ReadWrite */, options = 0, error = 0;
    int64_t offset = 0;
    int origin = 2 /* End */;
    void *exc = NULL;
    void *open_args[6];
    void *seek_args[4];
    void *ret;
    intptr_t handle;

    if (!domain_get || !string_new || !invoke || !unbox || !open_method)
        return -2;
    open_args[0] = string_new(domain_get(), path);
    open_args[1] = &mode;
    open_args[2] = &access;
    open_args[3] = &share;
    open_args[4] = &options;
    open_args[5] = &error;
    ret = invoke(open_method, NULL, open_args, &exc);
    if (exc != NULL || ret == NULL)
        return -1;
    handle = *(intptr_t *)unbox(ret);
    if (handle != -1 && seek_method != NULL) {
        seek_args[0] = &handle;
        seek_args[1] = &offset;
        seek_args[2] = &origin;
        seek_args[3] = &error;
        invoke(seek_method, NULL, seek_args, &exc);
    }
    return handle;
}

intptr_t CreateFile(const char *lpFileName, int dwDesiredAccess, int dwShareMode,
                    int lpSecurityAttributes, int dwCreationDisposition,
                    int dwFlagsAndAttributes, int hTemplateFile)
{
    const char *path;
    intptr_t handle;
    int fd;

    if (lpFileName == NULL)
        return -1;
    path = getenv(lpFileName);
    if (path == NULL || *path == '\0')
        path = lpFileName;
    handle = mono_open(path);
    if (handle != -2)
        return handle;
    fd = open(path, O_RDWR | O_CREAT | O_APPEND, 0644);
    return fd < 0 ? -1 : (intptr_t)fd;
}
