/* Stand-in for the Windows calls that ExtListAndCombo makes (User32.dll and Comctl32.dll) under
   Mono. Each entry point, with its Windows signature, hands its call through Mono's embedding API
   to the Visual Basic module ExtListAndComboStubs.User32, found in ExtListAndComboStubs.dll beside
   this library, which does the work on the Mono control behind the handle. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <limits.h>
#include <stdint.h>
#include <string.h>
#include <mono/jit/jit.h>
#include <mono/metadata/assembly.h>

typedef struct { int32_t x, y; } POINT;

/* Calls the module's function of that name; an exception or a missing module answers 0. */
static int32_t invoke(const char *name, int count, void **args)
{
    Dl_info self;
    char path[PATH_MAX] = "./";
    char *slash;
    MonoAssembly *assembly;
    MonoClass *module;
    MonoMethod *method;
    MonoObject *exception = NULL, *result;

    if (dladdr((void *)invoke, &self) && strlen(self.dli_fname) < sizeof path - 32)
        strcpy(path, self.dli_fname);
    slash = strrchr(path, '/');
    strcpy(slash ? slash + 1 : path, "ExtListAndComboStubs.dll");
    assembly = mono_domain_assembly_open(mono_domain_get(), path);
    if (!assembly)
        return 0;
    module = mono_class_from_name(mono_assembly_get_image(assembly), "ExtListAndComboStubs", "User32");
    method = module ? mono_class_get_method_from_name(module, name, count) : NULL;
    if (!method)
        return 0;
    result = mono_runtime_invoke(method, NULL, args, &exception);
    return exception || !result ? 0 : *(int32_t *)mono_object_unbox(result);
}

intptr_t SendMessage(void *hWnd, uint32_t Msg, uintptr_t wParam, intptr_t lParam)
{
    int32_t msg = (int32_t)Msg, w = (int32_t)wParam, l = (int32_t)lParam;
    void *args[] = { &hWnd, &msg, &w, &l };
    return invoke("SendMessage", 4, args);
}

int GetComboBoxInfo(void *hwndCombo, void *pcbi)
{
    void *args[] = { &hwndCombo, &pcbi };
    return invoke("GetComboBoxInfo", 2, args);
}

int ScreenToClient(void *hWnd, POINT *lpPoint)
{
    void *args[] = { &hWnd, &lpPoint };
    return invoke("ScreenToClient", 2, args);
}

int ClientToScreen(void *hWnd, POINT *lpPoint)
{
    void *args[] = { &hWnd, &lpPoint };
    return invoke("ClientToScreen", 2, args);
}

int GetWindowRect(void *hWnd, void *lpRect)
{
    void *args[] = { &hWnd, &lpRect };
    return invoke("GetWindowRect", 2, args);
}

int GetClientRect(void *hWnd, void *lpRect)
{
    void *args[] = { &hWnd, &lpRect };
    return invoke("GetClientRect", 2, args);
}

int LBItemFromPt(void *hLB, POINT pt, int bAutoScroll)
{
    void *args[] = { &hLB, &pt.x, &pt.y, &bAutoScroll };
    return invoke("LBItemFromPt", 4, args);
}
