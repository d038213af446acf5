' The tests share stand-in processes, windows and the JallevexDS.config beside the programs, so they
' run one collection at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
