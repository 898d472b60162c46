''' <summary>
''' Block ids of a recording file that are written by name (the others are literals in their
''' block classes): 8 is the analysis data block, as CRecordingFile reads it.
''' </summary>
Public Enum RecordingFileBlockID As Short
    SpectrumRecord = 8
End Enum
