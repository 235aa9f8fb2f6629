' The form and its spreadsheet control run on the test's own thread; tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
