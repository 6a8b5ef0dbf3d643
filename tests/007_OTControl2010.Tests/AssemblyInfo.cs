// The test classes run one after another: WinForms under Mono is not safe to start on two threads at once.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
