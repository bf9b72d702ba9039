Imports Xunit

' Database keeps one shared instance per store, so the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
