''' <summary>
''' Holds the task type codes as string constants. All of them are lowercase except SelectDialog,
''' whose value is camel-cased. The last three follow the "WF" comment. Because these are Const,
''' their values are compiled into each calling assembly, so changing a value requires rebuilding
''' every caller.
''' </summary>
Public Class TaskTypesConsts
  Public Const ScList = "sclist"
  Public Const ScCreate = "sccreate"
  Public Const RqList = "rqlist"
  Public Const RqCreate = "rqcreate"
  Public Const PaList = "palist"
  Public Const AuList = "aulist"
  Public Const SchList = "schlist"
  Public Const SchtList = "schtlist"
  Public Const SchEvList = "schevlist"
  Public Const WsList = "wslist"
  Public Const WsCreate = "wscreate"
  Public Const CompList = "complist"
  Public Const SpecList = "speclist"
  Public Const SpecCreate = "speccreate"
  Public Const SpecApproval = "specapproval"
  Public Const ChList = "chlist"
  Public Const EqList = "eqlist"
  Public Const DcList = "dclist"
  Public Const MaterialList = "materiallist"
  Public Const IpList = "iplist"
  Public Const MeList = "melist"
  Public Const FrameList = "framelist"
  Public Const PcList = "pclist"

  Public Const SelectDialog = "selectDialog"

  'WF
  Public Const WfList = "wflist"
  Public Const PlCreate = "plcreate"
  Public Const PlList = "pllist"
End Class
