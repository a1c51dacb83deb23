/* Stand-in for the Win32 user32.dll SetFocus, which the forms call (Declare ... Lib "user32.dll")
   and which Mono does not have: it gives the focus through Mono's own WinForms (XplatUI.SetFocus)
   and returns the window that had it. Mapped by the dllmap in 001_SytaVan/src/App.config. */
typedef void MonoObject;
extern void* mono_image_loaded(const char*);
extern void* mono_class_from_name(void*, const char*, const char*);
extern void* mono_class_get_method_from_name(void*, const char*, int);
extern MonoObject* mono_runtime_invoke(void*, void*, void**, MonoObject**);
extern void* mono_object_unbox(MonoObject*);
void* SetFocus(void* hwnd) {
  static void *set, *get;
  MonoObject *exc = 0, *r;
  void *prev = 0, *args[1];
  if (!set) {
    void* k = mono_class_from_name(mono_image_loaded("System.Windows.Forms"), "System.Windows.Forms", "XplatUI");
    set = mono_class_get_method_from_name(k, "SetFocus", 1);
    get = mono_class_get_method_from_name(k, "GetFocus", 0);
  }
  if (get && (r = mono_runtime_invoke(get, 0, 0, &exc))) prev = *(void**)mono_object_unbox(r);
  args[0] = &hwnd;
  mono_runtime_invoke(set, 0, args, &exc);
  return prev;
}
