' WinForms under Mono runs one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
