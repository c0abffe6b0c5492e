' The program keeps its configuration in fixed folders beside the assembly, so tests run one at a time
' (xunit.runner.json); each thread that shows forms gets its own context (FormTest.UseOwnContext).
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
