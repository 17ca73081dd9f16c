' Form1 is one window driven from one thread at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
