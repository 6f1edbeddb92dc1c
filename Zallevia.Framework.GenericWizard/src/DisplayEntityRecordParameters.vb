Imports Zallevia.Framework.BusinessLogic.GenericEntity

''' <summary>
'''   DisplayEntityRecordParameters specifies which record shall be opened.
''' </summary>
''' <remarks>The record can be specified using the entity name and recordid or by entityGE, should be using entityGE.</remarks>
Public Class DisplayEntityRecordParameters
    ''' <summary>
    '''   Determines if the record to display will be specified through the record ID or the ZalleviaGEBase object.
    ''' </summary>
    ''' <value>
    '''   False if entity name and recordID properties will be used.
    '''   True if ZalleviaGEBase object is being used.  
    ''' </value>
    Public UseEntityGE As Boolean

    ''' <summary>
    '''   Entity name to open if the UseEntityGE is False
    ''' </summary>
    Public Entity As String

    ''' <summary>
    '''   ID of the record to display if UseEntityGE is false
    ''' </summary>
    Public RecordID As Long

    ''' <summary>
    '''   ZalleviaGEBase object that represents a record from an Zallevia Entity.
    ''' </summary>
    Public EntityGE As ZalleviaGenericEntityBase

    ''' <summary>
    ''' All fields keep their defaults here: UseEntityGE False, RecordID 0, Entity and EntityGE
    ''' Nothing. Callers fill either Entity and RecordID, or EntityGE with UseEntityGE True.
    ''' </summary>
    Public Sub New()

    End Sub
End Class
