' Processor keeps its report and settings in module fields, so its tests run one at a time.
<CollectionDefinition("Processor", DisableParallelization:=True)>
Public Class ProcessorCollection
End Class
