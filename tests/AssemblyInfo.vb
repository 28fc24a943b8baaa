' The tests share one X display connection and CommPort's single instance, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
