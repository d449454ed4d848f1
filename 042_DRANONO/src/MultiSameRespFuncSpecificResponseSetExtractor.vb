' Maps a response function to the response set it draws from. Functions that are SOS entities get
' the configuration itself. Model or echelon entities go to a per-model or per-echelon extractor,
' and any other function raises an error. Each extractor is built on first use and cached in one
' of two dictionaries, so later calls for the same model or echelon reuse it.
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Entities

Public Class MultiSameRespFuncSpecificResponseSetExtractor
	Implements IResponseSetExtractor

	#Region " Private Properties "

	''' <summary>
	''' Holds one extractor per model, filled only by ResponseSet. No code here removes entries, so
	''' the caches grow with each distinct model or echelon seen.
	''' </summary>
	Private ReadOnly _modExtractors As Dictionary(Of Model, MultiSameModelResponseSetExtractor)
	Private ReadOnly _echExtractors As Dictionary(Of Echelon, MultiSameEchelonResponseSetExtractor)

	#End Region

	#Region " IResponseSetExtractor "

	Default Public ReadOnly Property ResponseSet(ByVal fromConfig As SOSUpgradeConfiguration, Optional ByVal forRespFunc As ResponseFunction = Nothing) As ResponseSet Implements IResponseSetExtractor.ResponseSet
		Get
			If forRespFunc Is Nothing Then Throw New ApplicationError("Cannot extract a response set from the MultiSameRespFuncSpecificResponseSetExtractor using a null response function.")
			' The SOS check runs first, so a function that is also a model or echelon entity still
			' resolves to the whole configuration.
			Dim isSE As ISOSEntity = TryCast(forRespFunc, ISOSEntity)
			If isSE IsNot Nothing Then Return fromConfig
			Dim imE As IModelEntity = TryCast(forRespFunc, IModelEntity)
			Dim ieE As IEchelonEntity = TryCast(forRespFunc, IEchelonEntity)
			' Model is tested before echelon, so a function that implements both is handled by its
			' model.
			If imE IsNot Nothing Then
				Dim mod_ As Model = imE.Model
				Dim extractor As MultiSameModelResponseSetExtractor = Nothing
				' On a miss, the new extractor is stored so that later calls for the same model
				' reuse it and do not construct another.
				If Not _modExtractors.TryGetValue(mod_, extractor) Then
					extractor = New MultiSameModelResponseSetExtractor(mod_)
					_modExtractors.Add(mod_, extractor)
				End If
				Return extractor.ResponseSet(fromConfig)
			ElseIf ieE IsNot Nothing Then
				Dim ech As Echelon = ieE.Echelon
				Dim extractor As MultiSameEchelonResponseSetExtractor = Nothing
				If Not _echExtractors.TryGetValue(ech, extractor) Then
					extractor = New MultiSameEchelonResponseSetExtractor(ech)
					_echExtractors.Add(ech, extractor)
				End If
				Return extractor.ResponseSet(fromConfig)
			Else
				Throw New ApplicationError("Encountered a response function that is not known to be any of an ISOSEntity, IModelEntity, or IEchelonEntity.  While being one of these is not a requirement of response functions, it is a requirement of the MultiSameRespFuncSpecificResponseSetExtractor.")
			End If
		End Get
	End Property

	#End Region

	#Region " Constructor "

	Public Sub New()
		' The capacity of 20 only sizes the first allocation; both dictionaries still grow past
		' it.
		_modExtractors = New Dictionary(Of Model, MultiSameModelResponseSetExtractor)(20)
		_echExtractors = New Dictionary(Of Echelon, MultiSameEchelonResponseSetExtractor)(20)
	End Sub

	#End Region

End Class
