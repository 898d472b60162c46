''' <summary>
''' Flume types CFlowFormulaCalculation.CalculateFlowConversionTable calculates a level-to-flow
''' table for.
''' </summary>
Public Enum enumHART_Linearization_Type
    fcPARSHALL_FLUME
    fcSHORT_APPROACH_FLUME
    fcMINING_FLUME
    fcVENTURI_FLUME
    fcBEVIS_FLUME_1013
    fcOpenChannel
End Enum
