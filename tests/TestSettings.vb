' The QuickBooks stand-in's store, the library's module globals and the config file are shared
' by the whole process, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
