CREATE TABLE [PNM_ckCom](
	[ckCom] [nvarchar](50) NULL,
	[ckcomFingerScanner] [nvarchar](50) NULL,
	[IClockServerIP] [nvarchar](500) NULL,
	[IsUpdateCmb1] [bit] NULL,
	[IsUpdateCmb2] [bit] NULL,
	[IsUpdatePosition] [bit] NULL
) ON [PRIMARY]
GO
CREATE TABLE [PNM_Cmb1](
	[Cmb1ID] [numeric](18, 0) NOT NULL,
	[Cmb1Code] [nvarchar](50) NULL,
	[Cmb1NameT] [nvarchar](150) NULL,
	[Cmb1NameE] [nvarchar](150) NULL,
	CONSTRAINT [PK_PNM_Cmb1] PRIMARY KEY CLUSTERED ([Cmb1ID] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
CREATE TABLE [PNM_Cmb2](
	[Cmb2ID] [numeric](18, 0) NOT NULL,
	[Cmb2Code] [nvarchar](20) NULL,
	[Cmb2NameT] [nvarchar](150) NULL,
	[Cmb2NameE] [nvarchar](150) NULL,
	CONSTRAINT [PK_PNM_Cmb2] PRIMARY KEY CLUSTERED ([Cmb2ID] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
CREATE TABLE [PNM_Position](
	[PositionID] [numeric](18, 0) NOT NULL,
	[PositionCode] [nvarchar](50) NULL,
	[PositionNameT] [nvarchar](150) NULL,
	[PositionNameE] [nvarchar](150) NULL,
	CONSTRAINT [PK_PNM_Position] PRIMARY KEY CLUSTERED ([PositionID] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
CREATE TABLE [com_company](
	[ID_Company] [int] NOT NULL,
	[Company_Code] [nvarchar](20) NULL,
	[Company_NameT] [nvarchar](150) NULL,
	[Company_NameE] [nvarchar](150) NULL,
	[ChkSendPersonToFingerScan] [bit] NULL,
	CONSTRAINT [PK_com_company] PRIMARY KEY CLUSTERED ([ID_Company] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
CREATE TABLE [pnt_person](
	[PersonID] [numeric](18, 0) NOT NULL,
	[PersonCode] [nvarchar](50) NULL,
	[PersonCardID] [nvarchar](20) NULL,
	[FnameT] [nvarchar](50) NULL,
	[LnameT] [nvarchar](50) NULL,
	[FnameE] [nvarchar](50) NULL,
	[LnameE] [nvarchar](50) NULL,
	[Cmb1ID] [numeric](18, 0) NULL,
	[Cmb2ID] [numeric](18, 0) NULL,
	[PositionID] [numeric](18, 0) NULL,
	[CompanyID] [int] NULL,
	[Resignstatus] [int] NULL,
	[chkDeletePerson] [int] NULL,
	CONSTRAINT [PK_pnt_person] PRIMARY KEY CLUSTERED ([PersonID] ASC) ON [PRIMARY]
) ON [PRIMARY]
GO
