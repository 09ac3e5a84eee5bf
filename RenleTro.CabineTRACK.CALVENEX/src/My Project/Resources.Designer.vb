''' <summary>The library's strings (My.Resources), read from the embedded
''' RenleTro.CabineTRACK.CALVENEX.Resources.resources that My Project/Resources.resx builds.</summary>
Namespace My.Resources

    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("RenleTro.CabineTRACK.CALVENEX.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property TextPipe() As String
            Get
                Return ResourceManager.GetString("TextPipe")
            End Get
        End Property

        Friend ReadOnly Property CharSpace() As String
            Get
                Return ResourceManager.GetString("CharSpace")
            End Get
        End Property

        Friend ReadOnly Property PartsSearch() As String
            Get
                Return ResourceManager.GetString("PartsSearch")
            End Get
        End Property

        Friend ReadOnly Property GetListOfMasterItems_IS_XTPK() As String
            Get
                Return ResourceManager.GetString("GetListOfMasterItems_IS_XTPK")
            End Get
        End Property

        Friend ReadOnly Property GetListOfMasterItems_XC_XTPK() As String
            Get
                Return ResourceManager.GetString("GetListOfMasterItems_XC_XTPK")
            End Get
        End Property

        Friend ReadOnly Property AppendComponentItemBaseToWhereClause() As String
            Get
                Return ResourceManager.GetString("AppendComponentItemBaseToWhereClause")
            End Get
        End Property

        Friend ReadOnly Property GetListOfMasterItemsFromDB() As String
            Get
                Return ResourceManager.GetString("GetListOfMasterItemsFromDB")
            End Get
        End Property

        Friend ReadOnly Property FindMasterItemsQuery() As String
            Get
                Return ResourceManager.GetString("FindMasterItemsQuery")
            End Get
        End Property

        Friend ReadOnly Property GetListOfGlazeItemsFromDB() As String
            Get
                Return ResourceManager.GetString("GetListOfGlazeItemsFromDB")
            End Get
        End Property

        Friend ReadOnly Property GetDetailedRFIDItemInfo() As String
            Get
                Return ResourceManager.GetString("GetDetailedRFIDItemInfo")
            End Get
        End Property

    End Module

End Namespace
