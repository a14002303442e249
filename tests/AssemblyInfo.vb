<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
