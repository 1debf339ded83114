''' <summary>
''' The project's own communication simulator, which MessageAssembly creates beside its protocol
''' object (m_objSimulator). No member of it is called: in demo mode MessageAssembly itself skips
''' the controller, so the class holds nothing more.
''' </summary>
Public Class clsCommunicationSimulator
End Class
