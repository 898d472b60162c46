''' <summary>
''' Holds a fixed-size spectrum of Int64 lines whose length is set once by the constructor. A count
''' of 0 gives an empty array. addSpectrumLineAtIndex writes one line and throws System.Exception
''' for any index outside 0 to Size - 1; for example, index 1024 fails when Size is 1024.
''' getSpectrumLines returns the internal array itself, so writes made through that array skip the
''' index check.
''' </summary>
<Serializable()> _
Public Class CCorrectedSpectrum

#Region "public Properties"

   Public ReadOnly Property Size() As Integer
       Get
           Return m_Size
       End Get
   End Property

#End Region 'Public Properties

#Region "Public Methods"

   ''' <summary>
   ''' Creates a new CorrectedSpectrum
   ''' </summary>
   ''' <param name="a_NumberOfSpectrumLines">Total number of spectrum lines (absolute)</param>
   Public Sub New(ByVal a_NumberOfSpectrumLines As Integer)
       m_SpectrumValuesLong = New Int64(-1) {}
       m_SpectrumValuesLong = New Int64(a_NumberOfSpectrumLines - 1) {}
       m_Size = a_NumberOfSpectrumLines
   End Sub

   Public Sub addSpectrumLineAtIndex(ByVal a_Spectrumline As Int64, ByVal a_Index As Integer)
       If a_Index >= 0 And a_Index < m_Size Then
           m_SpectrumValuesLong(a_Index) = a_Spectrumline
       Else
           Throw New System.Exception("Invalid Spectrum Line (add) Index: " & a_Index.ToString() & " at a size of " & m_Size.ToString())
       End If
   End Sub

   Public Function getSpectrumLines() As Int64()
       Return m_SpectrumValuesLong
   End Function

#End Region 'Public Methods

#Region "private attributes"

   Private m_SpectrumValuesLong As Int64()
   Private m_Size As Integer

#End Region 'private attributes

End Class
