Imports Xunit

' The parts keep their state in shared modules (MyOptions.Settings), so the test classes run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
