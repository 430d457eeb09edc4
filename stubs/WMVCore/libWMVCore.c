/* Stand-in for Windows Media's WMVCore.dll (not to be had here). Mono maps WMVCore.dll to this
 * library (dllmap in WMVLibrary.dll.config); WMCreateEditor hands back, through Mono's embedding
 * API, the managed editor of WMVCoreEditor.dll beside it as a COM interface pointer. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <string.h>
#include <mono/jit/jit.h>
#include <mono/metadata/assembly.h>

int WMCreateEditor(void **pp)
{
    Dl_info info;
    char path[4096], *dir;
    MonoAssembly *a;
    MonoObject *exc = NULL, *r;
    if (!dladdr((void *)WMCreateEditor, &info) || strlen(info.dli_fname) > sizeof path - 20) return 0x80004005;
    strcpy(path, info.dli_fname);
    dir = strrchr(path, '/');
    strcpy(dir ? dir + 1 : path, "WMVCoreEditor.dll");
    if (!(a = mono_domain_assembly_open(mono_domain_get(), path))) return 0x80004005;
    r = mono_runtime_invoke(mono_class_get_method_from_name(mono_class_from_name(mono_assembly_get_image(a), "WMVCore", "Editor"), "Create", 0), NULL, NULL, &exc);
    if (exc || !r) return 0x80004005;
    *pp = *(void **)mono_object_unbox(r);
    return 0;
}
