' Windows Forms under Mono does not stand windows and message loops on several threads at once,
' and tests that point the product's ServerPath at a folder of their own must not overlap: the
' tests run one by one.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
