-- Schema of bin/data.mdb, an SQLite file standing for the original Access file: the
-- connection runs this script when the file is missing. Dates are stored as text
-- 'yyyy-MM-dd HH:mm:ss', logical columns as 0/1.

-- Settings (系统 = 1, the four rows below, in this order) and pick lists (系统 = 0).
CREATE TABLE [配置表] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [项目] TEXT,
    [值] TEXT,
    [系统] BOOLEAN NOT NULL DEFAULT 0
);

-- To-do list (APP001).
CREATE TABLE [日程表] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [日期] DATETIME,
    [事项] TEXT,
    [已完成] BOOLEAN NOT NULL DEFAULT 0,
    [备注] TEXT
);

-- Customers (客户类型 '1') and suppliers ('2').
CREATE TABLE [客户表] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [客户名称] TEXT,
    [客户类型] TEXT,
    [客户地址] TEXT,
    [业务员] TEXT,
    [老板] TEXT,
    [电话] TEXT,
    [手机] TEXT,
    [期初金额] DOUBLE,
    [启用] BOOLEAN NOT NULL DEFAULT 0,
    [备注] TEXT
);

-- Products and stock (APP020); posting adds to 当前库存, so it starts at 0.
CREATE TABLE [产品表] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [产品名称] TEXT,
    [规格型号] TEXT,
    [产品类别] TEXT,
    [计量单位] TEXT,
    [单价] DOUBLE,
    [当前库存] DOUBLE DEFAULT 0,
    [备注] TEXT
);

-- Document headers: 单据类型 '1' receipt, '2' purchase order, '3' sales slip.
CREATE TABLE [单据主表] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [单据编号] TEXT,
    [单据类型] TEXT,
    [单据日期] DATETIME,
    [一级单位] TEXT,
    [二级单位] TEXT,
    [分厂] TEXT,
    [总数量] DOUBLE,
    [总金额] DOUBLE,
    [记账标志] BOOLEAN NOT NULL DEFAULT 0,
    [备注] TEXT
);

-- Document lines, linked to 单据主表 by (单据编号, 单据类型).
CREATE TABLE [单据子表] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [单据编号] TEXT,
    [单据类型] TEXT,
    [品名] TEXT,
    [规格] TEXT,
    [单位] TEXT,
    [数量] DOUBLE,
    [单价] DOUBLE,
    [金额] DOUBLE
);

-- Payments (单据类型 '2') and receipts ('3').
CREATE TABLE [收付款] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [日期] DATETIME,
    [单据类型] TEXT,
    [账户] TEXT,
    [一级单位] TEXT,
    [二级单位] TEXT,
    [金额] DOUBLE,
    [备注] TEXT
);

-- Payables (类型 '2') and receivables ('3') with running balances.
CREATE TABLE [应收应付] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [日期] DATETIME,
    [一级单位] TEXT,
    [二级单位] TEXT,
    [科目] TEXT,
    [期初] DOUBLE,
    [贷方] DOUBLE,
    [借方] DOUBLE,
    [结余] DOUBLE,
    [一级期初] DOUBLE,
    [一级结余] DOUBLE,
    [类型] TEXT,
    [备注] TEXT
);

-- Accounts (APP010); payments change 当前余额, so it starts at 0.
CREATE TABLE [账户表] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [账户名称] TEXT,
    [初始余额] DOUBLE,
    [当前余额] DOUBLE DEFAULT 0,
    [账户描述] TEXT
);

-- Cash ledger: 单据类别 '0' opening, '2' payment, '3' receipt, '4' income, '5' expense, '9' freight.
CREATE TABLE [资金表] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [日期] DATETIME,
    [科目] TEXT,
    [账户] TEXT,
    [往来单位] TEXT,
    [分厂] TEXT,
    [期初] DOUBLE,
    [收入] DOUBLE,
    [支出] DOUBLE,
    [结余] DOUBLE,
    [单据类别] TEXT,
    [备注] TEXT
);

-- Vehicles (APP028).
CREATE TABLE [车辆表] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [车主] TEXT,
    [车牌号] TEXT,
    [备注] TEXT
);

-- Freight ledger: 类型 '8' a charge, '9' a payment.
CREATE TABLE [运费登记] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [日期] DATETIME,
    [分厂] TEXT,
    [车牌号] TEXT,
    [车主] TEXT,
    [账户] TEXT,
    [期初] DOUBLE,
    [增加应付] DOUBLE,
    [减少应付] DOUBLE,
    [结余] DOUBLE,
    [类型] TEXT,
    [备注] TEXT
);

-- The four setting rows; the second, 公司名称, prints before every report title.
INSERT INTO [配置表] ([项目], [值], [系统]) VALUES ('XTMC', '进销存管理系统', 1);
INSERT INTO [配置表] ([项目], [值], [系统]) VALUES ('GSMC', '示例公司', 1);
INSERT INTO [配置表] ([项目], [值], [系统]) VALUES ('GSDZ', '示例地址', 1);
INSERT INTO [配置表] ([项目], [值], [系统]) VALUES ('LXDH', '000-00000000', 1);
