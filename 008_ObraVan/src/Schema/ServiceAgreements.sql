-- The service agreement tables that ObraVan.ServiceAgreement and its collections (ObraVan/DataClasses) load,
-- save and delete: one contract per customer agreement, with its jobs, item usage and equipment.
CREATE TABLE [dbo].[tblContract](
    [Id] [uniqueidentifier] NOT NULL PRIMARY KEY,
    [CustomerId] [uniqueidentifier] NOT NULL,
    [ContractName] [nvarchar](255) NULL,
    [ContractType] [nvarchar](255) NULL,
    [InceptionDate] [datetime] NULL,
    [ContractExpiry] [datetime] NULL,
    [WarrantyExpiry] [datetime] NULL,
    [LastRenewed] [datetime] NULL,
    [Status] [tinyint] NOT NULL DEFAULT ((0)),
    [MonthsBetweenBills] [smallint] NOT NULL DEFAULT ((0)),
    [ContractLengthMonths] [smallint] NOT NULL DEFAULT ((0)),
    [ContractAmount] [float] NOT NULL DEFAULT ((0)),
    [RenewalAmount] [float] NOT NULL DEFAULT ((0)),
    [EarlyDiscount] [float] NOT NULL DEFAULT ((0)),
    [BillAmount] [float] NOT NULL DEFAULT ((0)),
    [MinAmountForInvoice] [float] NOT NULL DEFAULT ((0)),
    [Notes] [nvarchar](max) NULL,
    [Salesperson] [nvarchar](255) NULL,
    [QBLineItem] [nvarchar](255) NULL,
    [ContractPO] [nvarchar](255) NULL,
    [CreatedBy] [nvarchar](50) NULL,
    [LastUpdated] [datetime] NULL,
    [LastUpdatedBy] [nvarchar](50) NULL
);
CREATE TABLE [dbo].[tblContractJob](
    [Id] [uniqueidentifier] NOT NULL PRIMARY KEY,
    [ContractId] [uniqueidentifier] NOT NULL,
    [CustomerId] [uniqueidentifier] NOT NULL,
    [VisitsIncluded] [smallint] NOT NULL DEFAULT ((0)),
    [OverageAmountPerVisit] [float] NOT NULL DEFAULT ((0)),
    [QBLineItem] [nvarchar](255) NULL,
    [CreatedBy] [nvarchar](50) NULL,
    [LastUpdated] [datetime] NULL,
    [LastUpdatedBy] [nvarchar](50) NULL
);
CREATE TABLE [dbo].[tblContractItemUsage](
    [Id] [uniqueidentifier] NOT NULL PRIMARY KEY,
    [ContractId] [uniqueidentifier] NOT NULL,
    [JItemRef] [nvarchar](255) NULL,
    [UnitsIncluded] [float] NOT NULL DEFAULT ((0)),
    [OveragePricePerUnit] [float] NOT NULL DEFAULT ((0)),
    [CreatedBy] [nvarchar](50) NULL,
    [LastUpdated] [datetime] NULL,
    [LastUpdatedBy] [nvarchar](50) NULL
);
CREATE TABLE [dbo].[tblContractEquipment](
    [Id] [uniqueidentifier] NOT NULL PRIMARY KEY,
    [ContractId] [uniqueidentifier] NOT NULL,
    [EquipmentId] [uniqueidentifier] NOT NULL,
    [CreatedBy] [nvarchar](50) NULL,
    [LastUpdated] [datetime] NULL,
    [LastUpdatedBy] [nvarchar](50) NULL
);
