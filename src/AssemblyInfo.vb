<Assembly: VB6SupportLibrary("DorteTia.VB6Library")>
