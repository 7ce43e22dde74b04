' Declares an empty class with no members, marked with the Obsolete attribute.
Imports VELLANIA.Common.DAL

Namespace Servizi
	<Obsolete>
	Public Class ServiziPeriodsCategory

	End Class
End Namespace
