/*
 * Stand-in for Windows' user32.dll under Mono, built into libuser32.so beside each program
 * that runs SyntaxHighlighterBox. It holds only the two functions the box imports and answers
 * from the box itself, called back through Mono's embedding API.
 */
#include <mono/metadata/image.h>
#include <mono/metadata/class.h>
#include <mono/metadata/object.h>

#define EM_GETFIRSTVISIBLELINE 0x00CE
#define EM_LINEINDEX 0x00BB

static MonoMethod *method(const char *klass, const char *name)
{
    MonoImage *image = mono_image_loaded("System.Windows.Forms");
    return mono_class_get_method_from_name(mono_class_from_name(image, "System.Windows.Forms", klass), name, 1);
}

/* Calls the box's own (possibly overridden) one-argument method and returns its int result. */
static int call(MonoObject *box, const char *name, void *arg)
{
    MonoObject *exc = NULL, *result;
    void *args[1] = { arg };

    result = mono_runtime_invoke(mono_object_get_virtual_method(box, method("TextBoxBase", name)), box, args, &exc);
    return (exc || !result) ? 0 : *(int *)mono_object_unbox(result);
}

int SendMessageA(void *hWnd, int wMsg, int wParam, int lParam)
{
    void *args[1] = { &hWnd };
    MonoObject *exc = NULL;
    MonoObject *box = mono_runtime_invoke(method("Control", "FromHandle"), NULL, args, &exc);
    int topLeft[2] = { 0, 0 };

    if (exc || !box)
        return 0;

    switch (wMsg) {
    case EM_LINEINDEX:
        return call(box, "GetFirstCharIndexFromLine", &wParam);
    case EM_GETFIRSTVISIBLELINE:
        wParam = call(box, "GetCharIndexFromPosition", topLeft);
        return call(box, "GetLineFromCharIndex", &wParam);
    }
    return 0;
}

/* Only stops repainting on Windows; nothing to hold back here. */
int LockWindowUpdate(int hWnd)
{
    return 1;
}
