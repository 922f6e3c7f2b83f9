' The tests share the databases, and Execute Material Cost Change reprices every item: run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
