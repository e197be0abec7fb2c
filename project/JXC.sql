-- JXC.sql: the schema of the outer data source 进销存管理 (the Access file JXC.mdb in the project
-- folder). The host stand-in opens JXC.mdb as an SQLite database and, when it is missing, creates it
-- from this script. Only tables and columns that the project's code uses are listed.
-- Types as Mono.Data.Sqlite maps them: TEXT -> String, INT -> Int32, DOUBLE -> Double,
-- DATETIME -> DateTime, BOOLEAN -> Boolean. Every table has [_Identify] as its key.
-- Document numbers (入库单号, 出库单号, 调拨单号, 拆分单号, 整合单号, 报损单号, 报溢单号, 盘点单号),
-- 客户ID and 供应商ID were AutoNumber columns: the code reads them right after AddNew. Here they are
-- INT columns that the host numbers when a row is added (DataCol AutoNumber in Project.xml).
-- 商品资料.库存总价 is an expression column of the host's table (Project.xml), not stored.

-- ===================== Master data =====================

CREATE TABLE [商品资料] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [商品编号] TEXT,
    [商品名称] TEXT,
    [商品类型] TEXT,
    [颜色] TEXT,
    [规格] TEXT,
    [单位] TEXT,
    [生产厂家] TEXT,
    [条形码] TEXT,
    [拼音码] TEXT,
    [仓库ID] TEXT,
    [库存数量] INT,
    [最新进价] DOUBLE
);

CREATE TABLE [仓库信息] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [仓库ID] TEXT,
    [仓库名称] TEXT
);

-- 供应商ID: copied into 入库单信息.供应商ID by part 008, no filter shows its type.
CREATE TABLE [供应商信息] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [供应商ID] INT,
    [供应商名称] TEXT,
    [联系人] TEXT,
    [手机号] TEXT
);

-- 客户ID: joined unquoted into filters ("客户ID = " & ...), so numeric (AutoNumber).
CREATE TABLE [客户基本资料] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [客户ID] INT,
    [客户名称] TEXT,
    [联系电话] TEXT,
    [所属区域] TEXT,
    [客户类型] TEXT,
    [客户阶段] TEXT,
    [客户来源] TEXT,
    [折扣等级] TEXT,
    [客户分类] TEXT,
    [业务员] TEXT
);

CREATE TABLE [跟单记录] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [客户ID] INT,
    [跟单日期] DATETIME,
    [跟单方式] TEXT,
    [跟单结果] TEXT
);

CREATE TABLE [相关联系人] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [客户ID] INT,
    [联系人] TEXT,
    [职位] TEXT
);

CREATE TABLE [员工信息] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [姓名] TEXT,
    [学历] TEXT,
    [所属区域] TEXT,
    [身份证号] TEXT
);

-- Permissions: one row per module (子模块 null) or sub-module, 用户 is a comma-separated list of
-- user and group names.
CREATE TABLE [授权] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [模块] TEXT,
    [子模块] TEXT,
    [用户] TEXT,
    [可见] BOOLEAN DEFAULT 0
);

-- The 授权 modules (the section pictures of 基础数据) and sub-modules (its navigation buttons),
-- open to everyone until the permission editor names users. They ship with 可见 True, so that a
-- user or group named on a row is refused it (a module disabled, a sub-module hidden).
INSERT INTO [授权] ([模块], [子模块]) VALUES
    ('系统提醒', NULL),
    ('系统提醒', 'Button_Click_a450acce'),
    ('基础数据', NULL),
    ('基础数据', '仓库设置'),
    ('基础数据', 'Button_Click_15694c8b'),
    ('基础数据', '商品资料管理'),
    ('基础数据', '客户跟进'),
    ('基础数据', 'Button_Click_9cede218'),
    ('基础数据', '添加商品'),
    ('基础数据', 'Button_Click_f592db0a'),
    ('基础数据', 'Button_Click_461b720a'),
    ('基础数据', 'Button_Click_57c0cf9a'),
    ('基础数据', 'Button_Click_fbbefc01'),
    ('基础数据', 'Button_Click_1b943af7'),
    ('基础数据', 'Button_Click_1d64616d'),
    ('基础数据', 'Button_Click_36847584'),
    ('基础数据', 'Button_Click_5c2e1c60'),
    ('基础数据', 'Button_Click_4e560bdf'),
    ('基础数据', 'Button_Click_6294a01f'),
    ('基础数据', 'Button_Click_6c0d396b'),
    ('入库管理', NULL),
    ('入库管理', 'Button_Click_78ef2f22'),
    ('入库管理', 'Button_Click_4e8620d2'),
    ('入库管理', 'Button_Click_807539d2'),
    ('入库管理', 'Button_Click_d147f3a3'),
    ('入库管理', 'Button_Click_5610f911'),
    ('入库管理', 'Button_Click_7128946e'),
    ('出库管理', NULL),
    ('出库管理', '修改出库单'),
    ('出库管理', '添加出库按钮'),
    ('出库管理', '出库单信息'),
    ('出库管理', 'Button_Click_7a158e6b'),
    ('出库管理', 'Button_Click_a8b7c0e2'),
    ('出库管理', 'Button_Click_3e572024'),
    ('出库管理', 'Button_Click_71ad1ad4'),
    ('库存管理', NULL),
    ('库存管理', '添加商品拆分'),
    ('库存管理', '添加商品整合'),
    ('库存管理', '商品报溢'),
    ('库存管理', '库存盘点'),
    ('库存管理', 'Button_Click_bb36b45c'),
    ('库存管理', 'Button_Click_bb762d20'),
    ('库存管理', 'Button_Click_bc1fad8a'),
    ('库存管理', 'Button_Click_bf61c9e0'),
    ('库存管理', 'Button_Click_c4d5d486'),
    ('库存管理', 'Button_Click_c6527a7c'),
    ('库存管理', 'Button_Click_e0654b15'),
    ('库存管理', 'Button_Click_e8eb6b2e'),
    ('库存管理', 'Button_Click_2ba7bbbd'),
    ('库存管理', 'Button_Click_3565c288'),
    ('库存管理', 'Button_Click_3824ea5e'),
    ('库存管理', 'Button_Click_3eb34a05'),
    ('库存管理', 'Button_Click_5281f5b2'),
    ('库存管理', 'Button_Click_5c464852'),
    ('库存管理', 'Button_Click_6ae6f561'),
    ('财务管理', NULL),
    ('财务管理', 'Button_Click_be2cdfc4'),
    ('财务管理', 'Button_Click_de1be135'),
    ('财务管理', 'Button_Click_63da68b9'),
    ('财务管理', 'Button_Click_66ed2666'),
    ('财务管理', 'Button_Click_1e4dbfac'),
    ('统计报表', NULL),
    ('统计报表', 'Button_Click_a6b615b5'),
    ('统计报表', 'Button_Click_b1fd15b5'),
    ('统计报表', 'Button_Click_e60f05c9'),
    ('统计报表', 'Button_Click_f563490b'),
    ('统计报表', 'Button_Click_ff921837'),
    ('统计报表', 'Button_Click_2f0c6ae0'),
    ('统计报表', 'Button_Click_3147c5f1'),
    ('统计报表', 'Button_Click_43d3148a'),
    ('统计报表', 'Button_Click_46af3193'),
    ('统计报表', 'Button_Click_528dd484'),
    ('统计报表', 'Button_Click_67334f3c'),
    ('统计报表', 'Button_Click_69d3c1fd'),
    ('系统管理', NULL),
    ('系统管理', 'Button_Click_22df346f'),
    ('系统管理', 'Button_Click_73249eaa'),
    ('系统管理', '定制Q群'),
    ('系统管理', 'Button_Click_1288263e'),
    ('系统管理', 'Button_Click_1a4ec1e4'),
    ('系统管理', 'Button_Click_d9f36438'),
    ('系统管理', '日志记录'),
    ('系统管理', 'Button7'),
    ('系统管理', '初始化'),
    ('系统管理', '合并去重'),
    ('系统管理', 'Button_Click_246655f6'),
    ('系统管理', 'Button_Click_43a52ecc'),
    ('系统管理', 'Button_Click_a059e546'),
    ('系统管理', 'Button_Click_bdf17f66'),
    ('系统管理', 'Button_Click_3b42bfb0'),
    ('系统管理', 'Button_Click_4dd78c5a');
UPDATE [授权] SET [可见] = 1;

-- ===================== Inbound orders =====================

-- 入库单号: document number (AutoNumber, see the note at the top).
CREATE TABLE [入库单信息] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [入库单号] INT,
    [日期] DATETIME,
    [入库单类型] TEXT,
    [供应商ID] INT,
    [供应商] TEXT,
    [仓库ID] TEXT,
    [库管员] TEXT,
    [采购员] TEXT,
    [实付总金额] DOUBLE,
    [欠款金额] DOUBLE,
    [是否审核] BOOLEAN DEFAULT 0,
    [是否结账] BOOLEAN DEFAULT 0,
    [是否入库] BOOLEAN DEFAULT 0
);

-- 采购单ID: the 入库单号 of the order the line belongs to.
CREATE TABLE [入库单明细] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [采购单ID] INT,
    [货品编号] TEXT,
    [货品名称] TEXT,
    [颜色] TEXT,
    [规格] TEXT,
    [单位] TEXT,
    [单价] DOUBLE,
    [数量] INT,
    [总金额] DOUBLE
);

-- ===================== Outbound orders =====================

-- 出库单号: document number (AutoNumber, see the note at the top).
CREATE TABLE [出库单信息] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [出库单号] INT,
    [日期] DATETIME,
    [出库单类型] TEXT,
    [客户ID] INT,
    [客户名称] TEXT,
    [业务员] TEXT,
    [仓库ID] TEXT,
    [调出仓库] TEXT,
    [实收总金额] DOUBLE,
    [欠款金额] DOUBLE,
    [是否审核] BOOLEAN DEFAULT 0,
    [是否结账] BOOLEAN DEFAULT 0,
    [是否出库] BOOLEAN DEFAULT 0
);

CREATE TABLE [出库单明细] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [出库单号] INT,
    [货品编号] TEXT,
    [货品名称] TEXT,
    [颜色] TEXT,
    [规格] TEXT,
    [单位] TEXT,
    [单价] DOUBLE,
    [数量] INT,
    [总金额] DOUBLE
);

-- ===================== Stock documents =====================

-- 调拨单号: document number (AutoNumber, see the note at the top).
CREATE TABLE [商品调拨] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [调拨单号] INT,
    [调拨日期] DATETIME,
    [调出仓库] TEXT,
    [调入仓库] TEXT,
    [经手人] TEXT,
    [总金额] DOUBLE,
    [是否审核] BOOLEAN DEFAULT 0
);

CREATE TABLE [调拨明细] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [调拨单号] INT,
    [货品编号] TEXT,
    [货品名称] TEXT,
    [颜色] TEXT,
    [规格] TEXT,
    [单位] TEXT,
    [进价] DOUBLE,
    [数量] INT,
    [总金额] DOUBLE
);

-- 拆分单号: document number (AutoNumber; part 003 also writes it from 拆分管理.TextBox1).
-- The row names the product that is split (商品编号 .. 单价, 数量) in warehouse 仓库ID.
CREATE TABLE [商品拆分] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [拆分单号] INT,
    [拆分日期] DATETIME,
    [仓库ID] TEXT,
    [商品编号] TEXT,
    [商品名称] TEXT,
    [颜色] TEXT,
    [规格] TEXT,
    [单位] TEXT,
    [单价] DOUBLE,
    [数量] INT,
    [经手人] TEXT,
    [是否审核] BOOLEAN DEFAULT 0
);

CREATE TABLE [拆分明细] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [拆分单号] INT,
    [货品编号] TEXT,
    [数量] INT
);

-- 整合单号: document number (AutoNumber, see the note at the top).
-- The row names the product that results (商品编号, 数量) in warehouse 仓库ID.
CREATE TABLE [商品整合] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [整合单号] INT,
    [整合日期] DATETIME,
    [仓库ID] TEXT,
    [商品编号] TEXT,
    [商品名称] TEXT,
    [数量] INT,
    [经手人] TEXT,
    [是否审核] BOOLEAN DEFAULT 0
);

CREATE TABLE [整合明细] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [整合单号] INT,
    [货品编号] TEXT,
    [货品名称] TEXT,
    [颜色] TEXT,
    [规格] TEXT,
    [单位] TEXT,
    [进价] DOUBLE,
    [数量] INT
);

-- 报损单号: document number (AutoNumber, see the note at the top).
CREATE TABLE [商品报损] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [报损单号] INT,
    [报损日期] DATETIME,
    [仓库ID] TEXT,
    [经手人] TEXT,
    [是否审核] BOOLEAN DEFAULT 0
);

CREATE TABLE [报损明细] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [报损单号] INT,
    [货品编号] TEXT,
    [货品名称] TEXT,
    [数量] INT,
    [总金额] DOUBLE
);

-- 报溢单号: document number (AutoNumber, see the note at the top).
CREATE TABLE [商品报溢] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [报溢单号] INT,
    [报溢日期] DATETIME,
    [仓库ID] TEXT,
    [经手人] TEXT,
    [是否审核] BOOLEAN DEFAULT 0
);

CREATE TABLE [报溢明细] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [报溢单号] INT,
    [货品编号] TEXT,
    [货品名称] TEXT,
    [颜色] TEXT,
    [规格] TEXT,
    [单位] TEXT,
    [进价] DOUBLE,
    [数量] INT,
    [总金额] DOUBLE
);

-- 盘点单号: document number (AutoNumber, see the note at the top).
CREATE TABLE [库存盘点] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [盘点单号] INT,
    [盘点日期] DATETIME,
    [仓库ID] TEXT,
    [经手人] TEXT,
    [是否盘点] BOOLEAN DEFAULT 0,
    [是否调库] BOOLEAN DEFAULT 0
);

-- 数量: stock when counted, 盘点数: counted, 盈亏 = 盘点数 - 数量.
CREATE TABLE [盘点明细] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [盘点单号] INT,
    [货品编号] TEXT,
    [货品名称] TEXT,
    [颜色] TEXT,
    [规格] TEXT,
    [单位] TEXT,
    [数量] INT,
    [盘点数] INT,
    [盈亏] INT
);

-- ===================== Finance =====================

-- 采购单ID: the 入库单号 paid for (empty for other expenses).
CREATE TABLE [采购付款] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [采购单ID] INT,
    [付款日期] DATETIME,
    [付款项目] TEXT,
    [支付方式] TEXT,
    [付款人] TEXT,
    [收款人] TEXT,
    [付款金额] DOUBLE
);

-- 出库单号: the order received for (empty for other income).
CREATE TABLE [销售收款] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [出库单号] INT,
    [收款日期] DATETIME,
    [收款项目] TEXT,
    [支付方式] TEXT,
    [收款人] TEXT,
    [付款人] TEXT,
    [收款金额] DOUBLE
);

CREATE TABLE [银行账户信息] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [名称] TEXT,
    [账号] TEXT,
    [金额] DOUBLE
);

CREATE TABLE [存取款信息] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [日期] DATETIME,
    [操作类型] TEXT,
    [金额] DOUBLE
);

CREATE TABLE [转账信息] (
    [_Identify] INTEGER PRIMARY KEY AUTOINCREMENT,
    [操作日期] DATETIME,
    [转出账户] TEXT,
    [转入账户] TEXT,
    [金额] DOUBLE
);
