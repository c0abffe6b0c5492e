' The program keeps its configuration in fixed folders beside the assembly, so tests run one at a time,
' all on one runner thread (xunit.runner.json): Mono sends Await continuations to the first UI thread.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
