' The Host (its open editors) and the Windows Forms editors are shared by the whole test process, so the
' test classes run one at a time (as in the C# tests).
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
