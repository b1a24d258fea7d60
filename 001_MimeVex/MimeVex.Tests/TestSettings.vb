' The tests share process-wide state (environment variables, fixed loopback ports): run them
' one class at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
