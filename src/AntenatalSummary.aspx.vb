Imports Newtonsoft.Json
Imports System.Web.Services
Imports System.Web.Script.Services
Imports CylazaFx40.Sysatro.CAS.Domain.Security

Partial Class EMR_AntenatalSummary
    Inherits System.Web.UI.Page
End Class
