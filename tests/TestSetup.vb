' Windows Forms, the registry and the library's shared state are process-wide: tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
