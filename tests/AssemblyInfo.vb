' The tests share the program's module state and its windows, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
