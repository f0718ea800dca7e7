// The Host (its plug-in folders, open editors) and the Windows Forms editors are shared by the whole test
// process, so the test classes run one at a time.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
