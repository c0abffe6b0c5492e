' The program keeps its configuration in fixed folders beside the assembly, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
