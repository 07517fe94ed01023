-- Schema of the project's database bin/data.mdb: an SQLite file standing for the original
-- Access file. The connection runs this script once, when bin/data.mdb is missing, to create
-- it. Holds every table and column that the code uses.
-- Types as Mono.Data.Sqlite maps them: TEXT -> String, DATETIME -> DateTime (stored as text
-- 'yyyy-MM-dd HH:mm:ss'), DOUBLE -> Double, BOOLEAN -> Boolean (stored 0/1), and the
-- auto-numbered [_Identify] -> Int64. Codes such as 单据类型, 客户类型, 类型 and 单据类别 are TEXT,
-- because the code compares them with quoted values such as '2'.

-- Settings and pick lists. The four setting rows come first (系统 = 1) and stay in that order,
-- because the settings form Xtxx shows and saves DataRows(0)..DataRows(3) by position in
-- TextBox1-4. Rows that the list editors add (项目 FCSJ 分厂, Ywry 业务员, HPLB 货品类别,
-- SRLX 收入类型, FYLX 费用类型) set only 项目 and 值, so 系统 defaults to 0; 系统初始化 (SJCS)
-- deletes the rows with 系统 = 0.
CREATE TABLE IF NOT EXISTS [配置表] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [项目] TEXT,
    [值] TEXT,
    [系统] BOOLEAN NOT NULL DEFAULT 0
);

-- To-do list (APP001; 004_part's table events). 日期 and 已完成 are what the code uses; 事项
-- and 备注 hold the text of the entry.
CREATE TABLE IF NOT EXISTS [日程表] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [日期] DATETIME,
    [事项] TEXT,
    [已完成] BOOLEAN NOT NULL DEFAULT 0,
    [备注] TEXT
);

-- Customers (APP007, 客户类型 '1') and suppliers (APP004, 客户类型 '2').
CREATE TABLE IF NOT EXISTS [客户表] (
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

-- Products and stock (APP020; drop-downs Jcsj12 and the 品名 cells). 当前库存 is changed by
-- "set [当前库存] = [当前库存] + n" on posting, which a NULL would
-- swallow: it starts at 0.
CREATE TABLE IF NOT EXISTS [产品表] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [产品名称] TEXT,
    [规格型号] TEXT,
    [产品类别] TEXT,
    [计量单位] TEXT,
    [单价] DOUBLE,
    [当前库存] DOUBLE DEFAULT 0,
    [备注] TEXT
);

-- Document headers: 单据类型 '1' finished-goods receipt (APP021), '2' purchase order (APP005),
-- '3' sales slip (APP009). 一级单位 is the supplier or the salesperson, 二级单位 the site.
-- Joined with 单据子表 on (单据编号, 单据类型); the join queries name 分厂, 单据日期, 一级单位 and
-- 二级单位 unprefixed, so 单据子表 must not have those columns. 总数量 and 总金额 are the
-- columns that Cx_xsd totals on APP009Table1.
CREATE TABLE IF NOT EXISTS [单据主表] (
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

-- Document lines, linked to 单据主表 by (单据编号, 单据类型). The join queries name 品名, 规格,
-- 单位, 数量, 单价 and 金额 unprefixed, so 单据主表 must not have those columns.
CREATE TABLE IF NOT EXISTS [单据子表] (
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

-- Payments (APP006, 单据类型 '2') and receipts (APP024, 单据类型 '3').
CREATE TABLE IF NOT EXISTS [收付款] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [日期] DATETIME,
    [单据类型] TEXT,
    [账户] TEXT,
    [一级单位] TEXT,
    [二级单位] TEXT,
    [金额] DOUBLE,
    [备注] TEXT
);

-- Receivables/payables ledger with running balances (APP023 payables 类型 '2', APP025
-- receivables 类型 '3'). 期初/结余 run per (一级单位, 二级单位), 一级期初/一级结余 per 一级单位;
-- 贷方 increases, 借方 decreases.
CREATE TABLE IF NOT EXISTS [应收应付] (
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

-- Settlement accounts (APP010). 当前余额 is changed by "set 当前余额 = 当前余额 ± n", which a
-- NULL would swallow: it starts at 0.
CREATE TABLE IF NOT EXISTS [账户表] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [账户名称] TEXT,
    [初始余额] DOUBLE,
    [当前余额] DOUBLE DEFAULT 0,
    [账户描述] TEXT
);

-- Cash ledger with a running balance per 账户 (APP011). 单据类别: '0' opening entry, '2'
-- payment, '3' receipt, '4' income and '5' expense entered on APP011 (the expenses summed per
-- 分厂 by APP015), '9' freight payment.
CREATE TABLE IF NOT EXISTS [资金表] (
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
CREATE TABLE IF NOT EXISTS [车辆表] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [车主] TEXT,
    [车牌号] TEXT,
    [备注] TEXT
);

-- Freight ledger with a running balance per 车主 (APP029): 类型 '8' a charge (增加应付, with
-- 分厂 and 车牌号), '9' a payment (减少应付, with 账户).
CREATE TABLE IF NOT EXISTS [运费登记] (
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

-- The four setting rows, in the order the settings form shows them: 0 系统名称, 1 公司名称
-- (printed before every report title, DataRows(1)), 2 公司地址, 3 联系电话. Each is inserted
-- only when its 项目 is not there yet.
INSERT INTO [配置表] ([项目], [值], [系统])
SELECT 'XTMC', '进销存管理系统', 1
WHERE NOT EXISTS (SELECT 1 FROM [配置表] WHERE [项目] = 'XTMC');

INSERT INTO [配置表] ([项目], [值], [系统])
SELECT 'GSMC', '示例公司', 1
WHERE NOT EXISTS (SELECT 1 FROM [配置表] WHERE [项目] = 'GSMC');

INSERT INTO [配置表] ([项目], [值], [系统])
SELECT 'GSDZ', '示例地址', 1
WHERE NOT EXISTS (SELECT 1 FROM [配置表] WHERE [项目] = 'GSDZ');

INSERT INTO [配置表] ([项目], [值], [系统])
SELECT 'LXDH', '000-00000000', 1
WHERE NOT EXISTS (SELECT 1 FROM [配置表] WHERE [项目] = 'LXDH');
