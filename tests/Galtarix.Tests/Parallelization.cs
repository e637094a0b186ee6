// Windows Forms under Mono does not stand windows and message loops on several threads at once:
// test classes that open forms hang when xunit runs them side by side. The tests run one by one.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
