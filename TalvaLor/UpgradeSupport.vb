''' <summary>
''' Holds one shared DAO database engine instance, whose LoginTimeout SaveRegistrySettings sets.
''' </summary>
Module UpgradeSupport
    Friend DAODBEngine_definst As New DAO.DBEngine
End Module
