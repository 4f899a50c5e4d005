''' <summary>
''' Groups related values as plain public fields with no methods: dialog settings, index entry
''' fields, number data, and search and replace text pairs. Being structures, they copy by value on
''' assignment, yet their ArrayList and array fields are references, so a copy shares those lists
''' with the original. Reference fields start as Nothing and Boolean fields as False until assigned.
''' </summary>
Public Structure IndexDialogPara

    'Para B2iファイル
    Public B2iName As String

    'OutputSetDialogParam
    Public TabPosi As Integer
    Public BatchTab1 As Boolean
    Public BatchTab2 As Boolean
    Public BatchTab3 As Boolean

    'IDListPara
    Public P1_InFileList As System.Collections.ArrayList

    Public P1_IDUSECheck As Boolean
    Public P1_IDFileList As System.Collections.ArrayList

    Public P1_MarkerUSECheck As Boolean
    Public P1_MarkerFileList As System.Collections.ArrayList

    Public P1_outFileNameText As String
    Public P1_outFileOpenCheck As Boolean

    'SakuinPara
    Public P2_BunruiComb As String
    Public P2_inFileNameText As String 'P2_MaterialNameText
    Public P2_SortKeyComb As String
    Public P2_SameCheck As Boolean
    Public P2_SameMarkText As String
    Public P2_SameRangeStartText As String
    Public P2_SameRangeEndText As String

    Public P2_NumAddCheck As Boolean
    Public P2_SPLITText As String
    Public P2_NumText As String

    Public P2_DarcyAddCheck As Boolean
    Public P2_KugiriText As String
    Public P2_DarcyCheck As Boolean
    Public P2_DarcyText As String

    Public P2_NumbleUseCheck As Boolean 'PlaceSNoUseCheckBox
    Public P2_outFileNameText As String
    Public P2_outFileOpenCheck As Boolean

    'JoinPara
    Public P3_IDFileList As System.Collections.ArrayList
    Public P3_infoFileNameText As String

    Public P3_PageTagLeaveCheck As Boolean
    Public P3_BackFileList As System.Collections.ArrayList

End Structure

 
''' <summary>
''' Most index entry fields are held as strings, including number-like ones such as id_fileNo and
''' NumbleNo.
''' </summary>
Public Structure IndexPara
    Public SakuinID As String 'IDFactory
    Public Yomi As String
    Public Key As String
    Public Print As String
    Public Kankei As String
    Public NumbleUse As String
    Public Bunrui As String
    Public id As String
    Public id_fileNo As String
    Public id_autoNo As String
    Public SakuinTaisho As String
    Public NumbleNo As String
    Public DanNo As String
    Public SakuinDelete As String
    Public MainFlg As String

    ''' <summary>
    ''' These are the only numeric fields in this structure, and they default to 0.
    ''' </summary>
    Public FirstSakuinTaisyo As Long
    Public FirstPrint As Long

    Public orgData As String

    ''' <summary>
    ''' The array stays Nothing until it is sized or assigned.
    ''' </summary>
    Public Kakusu_Yomi() As String
    ''' <summary>
    ''' Each Len_ list must be created before use, and copies of the structure share the same list
    ''' objects.
    ''' </summary>
    Public Len_Yomi As System.Collections.ArrayList
    Public Len_Print As System.Collections.ArrayList
    Public Len_SakuinTaisho As System.Collections.ArrayList
    Public Len_Key As System.Collections.ArrayList 'ソートキーは敢えて文字長も覚えておく
    Public Len_Bunrui As System.Collections.ArrayList

End Structure

''' <summary>
''' Keeps each number both as a Long value and as string data, with an ID string alongside.
''' </summary>
Public Structure NumbleData
    Public NumValue As Long
    Public DanValue As Long
    Public NumData As String
    Public DanData As String
    Public IDData As String

End Structure

'SubTableStruct
Public Structure TableOneData
    Public SerchText As String
    Public ReplaceText As String
End Structure
