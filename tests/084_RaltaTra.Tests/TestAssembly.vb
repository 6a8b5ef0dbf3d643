' The engine keeps its state in module globals (as the host's one engine does), so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
