Imports System.Reflection

''' <summary>
''' Every member uses GetExecutingAssembly, so these are details of the assembly that holds this
''' class, not of the caller.
''' </summary>
Public Class ProjectInfo
	''' <summary>
	''' These are instance properties on a class with no fields, so every instance returns the same
	''' values, and each read queries reflection again rather than caching.
	''' </summary>
	ReadOnly Property AsmName() As String
		Get
			Return Assembly.GetExecutingAssembly.GetName.Name.ToString
		End Get
	End Property

	ReadOnly Property AsmFQName() As String
		Get
			' The full name adds version, culture and public key token to the simple name that
			' AsmName returns.
			Return Assembly.GetExecutingAssembly.GetName.FullName.ToString
		End Get
	End Property

	ReadOnly Property CodeBase() As String
		Get
			Return Assembly.GetExecutingAssembly.CodeBase
		End Get
	End Property

	ReadOnly Property Copyright() As String
		Get
			Dim oAttributeType As Type
			Dim oAttribute As AssemblyCopyrightAttribute
			Dim oAttributes() As Object

			oAttributeType = GetType(AssemblyCopyrightAttribute)
			oAttributes = Assembly.GetExecutingAssembly().GetCustomAttributes(oAttributeType, False)
			oAttribute = CType(oAttributes(0), AssemblyCopyrightAttribute)

			Return oAttribute.Copyright
		End Get
	End Property

	ReadOnly Property Company() As String
		Get
			Dim oAttributeType As Type
			Dim oAttribute As AssemblyCompanyAttribute
			Dim oAttributes() As Object

			oAttributeType = GetType(AssemblyCompanyAttribute)
			' Company, Description, Product and Title repeat this lookup with their own attribute
			' type, so each throws the same way when its attribute is absent.
			oAttributes = Assembly.GetExecutingAssembly().GetCustomAttributes(oAttributeType, False)
			oAttribute = CType(oAttributes(0), AssemblyCompanyAttribute)

			Return oAttribute.Company
		End Get
	End Property

	ReadOnly Property Description() As String
		Get
			Dim oAttributeType As Type
			Dim oAttribute As AssemblyDescriptionAttribute
			Dim oAttributes() As Object

			oAttributeType = GetType(AssemblyDescriptionAttribute)
			oAttributes = Assembly.GetExecutingAssembly().GetCustomAttributes(oAttributeType, False)
			oAttribute = CType(oAttributes(0), AssemblyDescriptionAttribute)

			Return oAttribute.Description
		End Get
	End Property

	ReadOnly Property Product() As String
		Get
			Dim oAttributeType As Type
			Dim oAttribute As AssemblyProductAttribute
			Dim oAttributes() As Object

			oAttributeType = GetType(AssemblyProductAttribute)
			oAttributes = Assembly.GetExecutingAssembly().GetCustomAttributes(oAttributeType, False)
			oAttribute = CType(oAttributes(0), AssemblyProductAttribute)

			Return oAttribute.Product
		End Get
	End Property

	ReadOnly Property Title() As String
		Get
			Dim oAttributeType As Type
			Dim oAttribute As AssemblyTitleAttribute
			Dim oAttributes() As Object

			oAttributeType = GetType(AssemblyTitleAttribute)
			oAttributes = Assembly.GetExecutingAssembly().GetCustomAttributes(oAttributeType, False)
			' Title comes from the title attribute, not from AsmName, so the two strings can
			' differ.
			oAttribute = CType(oAttributes(0), AssemblyTitleAttribute)

			Return oAttribute.Title
		End Get
	End Property

	ReadOnly Property Version() As String
		Get
			' The version is rendered as major.minor.build.revision, for example 1.2.0.0.
			Return Assembly.GetExecutingAssembly.GetName.Version.ToString
		End Get
	End Property
End Class
