' The program's shared state (AppCommon, the INI file) allows one running window at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
