' The tests share one TSE device library per process and one message box watcher view of all
' open forms, so they run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
