CREATE TABLE gxbm(ID INTEGER PRIMARY KEY AUTOINCREMENT, GXZL TEXT COLLATE NOCASE, GXBM TEXT COLLATE NOCASE);
INSERT INTO gxbm(GXZL,GXBM) VALUES
('JS','JS'),('ZS','ZS'),('OS','OS'),('HS','HS'),('YS','YS'),('WS','WS'),
('AS','AS'),('GD','GD'),('SD','SD'),('FD','FD'),('LD','LD'),('ZX','ZX'),
('QD','QD'),('MQ','MQ'),('YQ','YQ'),('TQ','TQ'),('DX','DX'),('YD','YD'),
('LT','LT'),('TV','TV'),('GB','GB'),('EX','EX'),('JX','JX'),('JT','JT'),
('KX','KX'),('SZ','SZ'),('QT','QT'),('SY','SY'),('RL','RL'),('DQ','DQ'),
('FS','FS'),('QG','QG'),('ZH','ZH'),('BM','BM'),('GS','GS'),('PS','PS'),
('DL','DL'),('RQ','RQ'),('TX','TX'),('GY','GY');
CREATE TABLE gxdbm(ID INTEGER PRIMARY KEY AUTOINCREMENT, GXZL TEXT COLLATE NOCASE, DTZFSW TEXT COLLATE NOCASE, GXBM TEXT COLLATE NOCASE);
INSERT INTO gxdbm(GXZL,DTZFSW,GXBM) VALUES
('GS','直线点','GS'),('PS','直线点','PS'),('DL','直线点','DL'),('RQ','直线点','RQ'),('TX','直线点','TX'),('GY','直线点','GY'),
('ZH','直线点','ZH'),('BM','直线点','BM');
CREATE TABLE gxdfsw(ID INTEGER PRIMARY KEY AUTOINCREMENT, GXZL TEXT COLLATE NOCASE, FSW TEXT COLLATE NOCASE, FHM TEXT COLLATE NOCASE, BZ TEXT COLLATE NOCASE);
INSERT INTO gxdfsw(GXZL,FSW,FHM,BZ) VALUES
('GS','检修井','GS_JXJ','new'),('GS','阀门井','GS_FMJ_1','new'),('GS','水表井','GS_SBJ','new'),('GS','消防井','GS_XFJ','new'),('GS','排气阀','GS_PQF','new'),('GS','排泥阀','GS_PNF','new'),
('GS','未知井','GS_WZJ','new'),('GS','通风井','GS_TFJ','new'),('GS','蝶阀','GS_DF','new'),('GS','闸阀','GS_ZF','new'),('GS','阀门','GS_FM','new'),('GS','水表','GS_SB','new'),
('GS','消火栓','GS_XHS','new'),('GS','消防栓','GS_XHS','new'),('GS','止回阀','GS_FM','new'),('GS','水鹤','GS_JXJ','new'),('GS','流量计','GS_SB','new'),('GS','预留口','GS_YLK','new'),
('GS','蒙板','GS_TCD','new'),('GS','进水口','GS_JSK','new'),('GS','出水口','GS_CSK','new'),('GS','伸缩器','GS_TCD','new'),('GS','出地点','GS_CRD','new'),('GS','入地点','GS_CRD','new'),
('GS','出入地','GS_CRD','new'),('GS','排气井','GS_PQJ','new'),('GS','排沙井','GS_JXJ','new'),('GS','窨井','GS_JXJ','new'),('GS','泵站','GS_BZ','new'),('GS','水池','GS_SC','new'),
('GS','水塔','GS_ST','new'),('GS','水源井','GS_SYJ','new'),('PS','检查井','PS_YSJ','new'),('PS','雨水井','PS_YSJ','new'),('PS','污水井','PS_WSJ','new'),('PS','跌水井','PS_DSJ','new'),
('PS','水封井','PS_JCJ','new'),('PS','冲洗井','PS_CXJ','new'),('PS','排气井','PS_PQJ','new'),('PS','沉泥井','PS_YSJ','new'),('PS','溢流井','PS_YSJ','new'),('PS','倒虹井','PS_YSJ','new'),
('PS','泵井','PS_YSJ','new'),('PS','连接暗井','PS_YSJ','new'),('PS','未知井','PS_WZJ','new'),('PS','通风井','PS_TFJ','new'),('PS','阀门','PS_FM','new'),('PS','雨落口','PS_JSK','new'),
('PS','进水口','PS_JSK','new'),('PS','出水口','PS_CSK','new'),('PS','预留口','PS_YLK','new'),('PS','化粪池','PS_HFC','new'),('PS','隔油池','PS_CDC','new'),('PS','雨水篦','PS_YSB','new'),
('PS','雨篦','PS_YSB','new'),('PS','污水篦','PS_YSB','new'),('PS','污篦','PS_YSB','new'),('PS','泵站','PS_BZ','new'),('DL','检修井','DL_JXJ','new'),('DL','手孔井','DL_SK','new'),
('DL','人孔井','DL_RK','new'),('DL','未知井','DL_WZJ','new'),('DL','通风井','DL_TFJ','new'),('DL','中间接头井','DL_JXJ','new'),('DL','灯杆','DL_LD','new'),('DL','路灯','DL_LD','new'),
('DL','电线杆','DL_DXG','new'),('DL','电杆','DL_DXG','new'),('DL','配电房','DL_JXX','new'),('DL','配电箱','DL_JXX','new'),('DL','配电房箱','DL_JXX','new'),('DL','杆上变压器','DL_BYQ','new'),
('DL','地面变压器','DL_BYQ','new'),('DL','路灯专用变压器','DL_BYQ','new'),('DL','低压开关柜','DL_KZG','new'),('DL','电力盖板','DL_JXJ','new'),('DL','接线箱','DL_JXX','new'),('DL','分线箱','DL_JXX','new'),
('DL','景观灯','DL_JXX','new'),('DL','灯箱','DL_JXX','new'),('DL','照明分线盒','DL_JXX','new'),('DL','控制柜','DL_KZG','new'),('DL','红绿灯','DL_HLD','new'),('DL','信号灯','DL_JTXHD','new'),
('DL','上杆','DL_SG','new'),('DL','出地点','DL_CRD','new'),('DL','入地点','DL_CRD','new'),('DL','出入地','DL_CRD','new'),('DL','预留口','DL_YLK','new'),('DL','铁塔','DL_TT','new'),
('DL','塔架','DL_TT','new'),('DL','高压铁塔','DL_GYTT','new'),('DL','射灯','DL_SD','new'),('DL','地灯','DL_SD','new'),('TX','手孔','TX_SK','new'),('TX','电信手孔','TX_SK','new'),
('TX','手孔井','TX_SK','new'),('TX','人孔','TX_RK','new'),('TX','电信人孔','TX_RK','new'),('TX','人孔井','TX_RK','new'),('TX','接线箱','TX_JXX','new'),('TX','分线箱','TX_JXX','new'),
('TX','杆上交接箱','TX_JXX','new'),('TX','未知井','TX_WZJ','new'),('TX','通风井','TX_TFJ','new'),('TX','电话亭','TX_DHT','new'),('TX','单车控制箱','TX_JXX','new'),('TX','监控器','TX_JKQ','new'),
('TX','监视器','TX_JKQ','new'),('TX','出地点','TX_CRD','new'),('TX','入地点','TX_CRD','new'),('TX','出入地','TX_CRD','new'),('TX','电杆','TX_DXG','new'),('TX','喇叭','TX_TCD','new'),
('TX','预留口','TX_YLK','new'),('TX','摄像头','TX_SXT','new'),('RQ','检修井','RQ_JXJ','new'),('RQ','阀门井','RQ_FMJ','new'),('RQ','未知井','RQ_WZJ','new'),('RQ','通风井','RQ_TFJ','new'),
('RQ','阀门','RQ_FM','new'),('RQ','凝水缸','RQ_NSG','new'),('RQ','盖堵','RQ_GM','new'),('RQ','出地点','RQ_CRD','new'),('RQ','入地点','RQ_CRD','new'),('RQ','出入地','RQ_CRD','new'),
('RQ','预留口','RQ_YLK','new'),('RQ','调压箱','RQ_TYX','new'),('GY','检修井','GY_JXJ','new'),('GY','阀门井','GY_JXJ','new'),('GY','未知井','GY_WZJ','new'),('GY','通风井','GY_TFJ','new'),
('GY','排污装置','GY_TYX','new'),('GY','排液装置','GY_TYX','new'),('GY','盖堵','GY_GM','new'),('GY','预留口','GY_YLK','new'),('GY','凝水缸','GY_NSG','new'),('GY','出地点','GY_CRD','new'),
('GY','入地点','GY_CRD','new'),('GY','出入地','GY_CRD','new'),('GY','调压箱','GY_TYX','new'),('GY','燃气柜','GY_RQG','new'),('GY','阀门','GY_FM','new'),('GY','排气阀','GY_FM','new'),
('ZH','检修井','QT_JXJ','new'),('ZH','检查井','QT_JXJ','new'),('BM','检修井','QT_JXJ','new'),('BM','检查井','QT_JXJ','new'),('ZH','阀门','GY_FM','new'),('BM','阀门','GY_FM','new'),
('ZH','窨井','QT_YJ','new'),('BM','窨井','QT_YJ','new'),('ZH','调压箱','QT_TYX','new'),('BM','调压箱','QT_TYX','new'),('ZH','未知井','QT_WZJ','new'),('BM','未知井','QT_WZJ','new'),
('ZH','通风井','QT_TFJ','new'),('BM','通风井','QT_TFJ','new'),('PS','沉淀池','PS_TCD','new'),('PS','方沟','PS_TCD','new'),('DL','交通监控器','DL_TCD','new'),('DL','交通信号杆','DL_TCD','new'),
('DL','灯箱（广告牌）','DL_TCD','new'),('RQ','放散装置','RQ_TCD','new'),('RQ','镁块','RQ_TCD','new'),('RQ','阀室','RQ_TCD','new'),('TX','信号灯','TX_TCD','new'),('TX','红绿灯','TX_TCD','new'),
('GY','标志桩','GY_TCD','new'),('GY','测试桩','GY_TCD','new'),('GY','穿越桩','GY_TCD','new'),('GY','通讯桩','GY_TCD','new'),('GY','转角桩','GY_TCD','new'),('GY','水工保护','GY_TCD','new'),
('GY','阀室','GY_TCD','new');
CREATE TABLE gxddtz(ID INTEGER PRIMARY KEY AUTOINCREMENT, GXZL TEXT COLLATE NOCASE, DTZ TEXT COLLATE NOCASE, FHM TEXT COLLATE NOCASE, BZ TEXT COLLATE NOCASE);
INSERT INTO gxddtz(GXZL,DTZ,FHM,BZ) VALUES
('GS','非普查区去向','GS_FPCQX','new'),('GS','变径','GS_BJ','new'),('GS','终止点','GS_TCD','new'),('GS','裸露点','GS_LLD','new'),('GS','管帽','GS_GM','new'),('GS','预留口','GS_YLK','new'),
('PS','沉淀池','PS_CDC','new'),('PS','非普查区去向','PS_FPCQX','new'),('PS','变径','PS_BJ','new'),('PS','裸露点','PS_LLD','new'),('PS','进水口','PS_JSK','new'),('PS','出水口','PS_CSK','new'),
('PS','预留口','PS_YLK','new'),('DL','非普查区去向','DL_FPCQX','new'),('DL','裸露点','DL_LLD','new'),('DL','预留口','DL_YLK','new'),('DL','上杆','DL_SG','new'),('TX','非普查区去向','TX_FPCQX','new'),
('TX','裸露点','TX_LLD','new'),('TX','上杆','TX_SG','new'),('TX','预留口','TX_YLK','new'),('RQ','非普查区去向','RQ_FPCQX','new'),('RQ','变径','RQ_BJ','new'),('RQ','裸露点','RQ_LLD','new'),
('RQ','管帽','RQ_GM','new'),('GY','变径','GY_BJ','new'),('GY','非普查区去向','GY_FPCQX','new'),('GY','裸露点','GY_LLD','new'),('GY','管帽','GY_GM','new'),('ZH','变径','QT_BJ','new'),
('BM','变径','QT_BJ','new'),('ZH','裸露点','QT_LLD','new'),('BM','裸露点','QT_LLD','new'),('ZH','非普查区去向','QT_FPCQX','new'),('BM','非普查区去向','QT_FPCQX','new'),('GS','直线点','GS_TCD','new'),
('GS','拐点','GS_TCD','new'),('GS','弯头','GS_TCD','new'),('GS','交叉点','GS_TCD','new'),('GS','三通','GS_TCD','new'),('GS','四通','GS_TCD','new'),('GS','五通','GS_TCD','new'),
('GS','多通','GS_TCD','new'),('GS','变材点','GS_TCD','new'),('GS','变坡点','GS_TCD','new'),('GS','变深点','GS_TCD','new'),('GS','起始点','GS_TCD','new'),('GS','井边点','GS_TCD','new'),
('GS','偏心点','GS_TCD','new'),('PS','直线点','PS_TCD','new'),('PS','拐点','PS_TCD','new'),('PS','弯头','PS_TCD','new'),('PS','交叉点','PS_TCD','new'),('PS','三通','PS_TCD','new'),
('PS','四通','PS_TCD','new'),('PS','五通','PS_TCD','new'),('PS','多通','PS_TCD','new'),('PS','变材点','PS_TCD','new'),('PS','变坡点','PS_TCD','new'),('PS','变深点','PS_TCD','new'),
('PS','转折点','PS_TCD','new'),('PS','起始点','PS_TCD','new'),('PS','终止点','PS_TCD','new'),('PS','进出房点','PS_TCD','new'),('PS','井边点','PS_TCD','new'),('PS','偏心点','PS_TCD','new'),
('DL','直线点','DL_TCD','new'),('DL','拐点','DL_TCD','new'),('DL','弯头','DL_TCD','new'),('DL','交叉点','DL_TCD','new'),('DL','分支点','DL_TCD','new'),('DL','变材点','DL_TCD','new'),
('DL','变坡点','DL_TCD','new'),('DL','变深点','DL_TCD','new'),('DL','起始点','DL_TCD','new'),('DL','终止点','DL_TCD','new'),('DL','进出房点','DL_TCD','new'),('DL','井边点','DL_TCD','new'),
('DL','偏心点','DL_TCD','new'),('DL','电缆接头','DL_TCD','new'),('DL','电缆盘留点','DL_TCD','new'),('DL','转折点','DL_TCD','new'),('RQ','直线点','RQ_TCD','new'),('RQ','拐点','RQ_TCD','new'),
('RQ','弯头','RQ_TCD','new'),('RQ','交叉点','RQ_TCD','new'),('RQ','三通','RQ_TCD','new'),('RQ','四通','RQ_TCD','new'),('RQ','五通','RQ_TCD','new'),('RQ','多通','RQ_TCD','new'),
('RQ','变材点','RQ_TCD','new'),('RQ','变坡点','RQ_TCD','new'),('RQ','变深点','RQ_TCD','new'),('RQ','转折点','RQ_TCD','new'),('RQ','起始点','RQ_TCD','new'),('RQ','终止点','RQ_TCD','new'),
('RQ','进出房点','RQ_TCD','new'),('RQ','井边点','RQ_TCD','new'),('RQ','偏心点','RQ_TCD','new'),('RQ','管末','RQ_TCD','new'),('RQ','出地点','RQ_TCD','new'),('TX','直线点','TX_TCD','new'),
('TX','拐点','TX_TCD','new'),('TX','弯头','TX_TCD','new'),('TX','交叉点','TX_TCD','new'),('TX','分支点','TX_TCD','new'),('TX','变材点','TX_TCD','new'),('TX','变坡点','TX_TCD','new'),
('TX','变深点','TX_TCD','new'),('TX','起始点','TX_TCD','new'),('TX','终止点','TX_TCD','new'),('TX','进出房点','TX_TCD','new'),('TX','井边点','TX_TCD','new'),('TX','偏心点','TX_TCD','new'),
('TX','断头','TX_TCD','new'),('TX','引上点','TX_TCD','new'),('GY','直线点','GY_TCD','new'),('GY','弯头','GY_TCD','new'),('GY','拐点','GY_TCD','new'),('GY','交叉点','GY_TCD','new'),
('GY','三通','GY_TCD','new'),('GY','四通','GY_TCD','new'),('GY','五通','GY_TCD','new'),('GY','多通','GY_TCD','new'),('GY','变材点','GY_TCD','new'),('GY','变坡点','GY_TCD','new'),
('GY','变深点','GY_TCD','new'),('GY','井边点','GY_TCD','new'),('GY','偏心点','GY_TCD','new'),('GY','起始点','GY_TCD','new'),('GY','终止点','GY_TCD','new'),('ZH','直线点','QT_TCD','new'),
('ZH','弯头','QT_TCD','new'),('ZH','拐点','QT_TCD','new'),('ZH','交叉点','QT_TCD','new'),('ZH','三通','QT_TCD','new'),('ZH','四通','QT_TCD','new'),('ZH','五通','QT_TCD','new'),
('ZH','多通','QT_TCD','new'),('ZH','变材点','QT_TCD','new'),('ZH','变坡点','QT_TCD','new'),('ZH','变深点','QT_TCD','new'),('ZH','井边点','QT_TCD','new'),('ZH','偏心点','QT_TCD','new'),
('ZH','起始点','QT_TCD','new'),('ZH','终止点','QT_TCD','new'),('BM','直线点','QT_TCD','new'),('BM','弯头','QT_TCD','new'),('BM','拐点','QT_TCD','new'),('BM','交叉点','QT_TCD','new'),
('BM','三通','QT_TCD','new'),('BM','四通','QT_TCD','new'),('BM','五通','QT_TCD','new'),('BM','多通','QT_TCD','new'),('BM','变材点','QT_TCD','new'),('BM','变坡点','QT_TCD','new'),
('BM','变深点','QT_TCD','new'),('BM','井边点','QT_TCD','new'),('BM','偏心点','QT_TCD','new'),('BM','起始点','QT_TCD','new'),('BM','终止点','QT_TCD','new');
CREATE TABLE gxcl(ID INTEGER PRIMARY KEY AUTOINCREMENT, GXZL TEXT COLLATE NOCASE, GXCL TEXT COLLATE NOCASE);
INSERT INTO gxcl(GXZL,GXCL) VALUES
('GS','钢塑复合'),('GS','铝塑复合'),('GS','玻璃钢夹沙'),('GS','钢'),('GS','灰口铸铁'),('GS','球墨铸铁'),
('GS','自应力混泥土'),('GS','预应力混泥土'),('GS','热镀锌钢'),('GS','不锈钢'),('GS','PVC'),('GS','PPR'),
('GS','PE'),('GS','塑胶'),('GS','铁'),('GS','其它'),('PS','砼'),('PS','PVC'),
('PS','砖'),('PS','钢'),('PS','铸铁'),('PS','玻璃钢'),('PS','塑料'),('PS','陶瓷'),
('PS','塑胶'),('PS','铁'),('PS','其它'),('DL','砼'),('DL','PVC'),('DL','砖'),
('DL','钢'),('DL','塑胶'),('DL','HDPE'),('DL','MPP'),('DL','其它'),('RQ','钢'),
('RQ','钢骨架'),('RQ','灰口铸铁'),('RQ','PE'),('RQ','塑胶'),('RQ','其它'),('TX','灰管'),
('TX','PVC'),('TX','钢套塑'),('TX','塑胶'),('TX','其它'),('GY','钢'),('GY','铸铁'),
('GY','PE'),('GY','塑胶'),('GY','铁'),('GY','其它');
CREATE TABLE gxmsfs(ID INTEGER PRIMARY KEY AUTOINCREMENT, MSFS TEXT COLLATE NOCASE);
INSERT INTO gxmsfs(MSFS) VALUES
('直埋'),('矩形管沟'),('圆形管沟'),('拱形管沟'),('人防'),('管块'),
('套管'),('小管沟'),('架空'),('隧道'),('坚井');
CREATE TABLE gxdjgxz(ID INTEGER PRIMARY KEY AUTOINCREMENT, JGXZ TEXT COLLATE NOCASE);
INSERT INTO gxdjgxz(JGXZ) VALUES
('圆形'),('矩形');
CREATE TABLE gxdjgcl(ID INTEGER PRIMARY KEY AUTOINCREMENT, JGCL TEXT COLLATE NOCASE);
INSERT INTO gxdjgcl(JGCL) VALUES
('铸铁'),('钢筋混凝土'),('复合材料'),('砼');
CREATE TABLE gxdpjgg(ID INTEGER PRIMARY KEY AUTOINCREMENT, PJGG TEXT COLLATE NOCASE);
CREATE TABLE gxyl(ID INTEGER PRIMARY KEY AUTOINCREMENT, YL TEXT COLLATE NOCASE, GXZL TEXT COLLATE NOCASE);
INSERT INTO gxyl(YL,GXZL) VALUES
('低压','RQ'),('中压','RQ'),('高压','RQ'),('无压','GY'),('低压','GY'),('中压','GY'),
('高压','GY');
CREATE TABLE jkfs(ID INTEGER PRIMARY KEY AUTOINCREMENT, mingcheng TEXT COLLATE NOCASE, bm TEXT COLLATE NOCASE, gxzl TEXT COLLATE NOCASE);
INSERT INTO jkfs(mingcheng,bm,gxzl) VALUES
('柔性接口','1','GS'),('刚性接口','2','GS'),('焊接','3','GS'),('热熔','4','GS'),('粘接','5','GS'),('螺纹连接','6','GS'),
('卡套连接','7','GS'),('其它','8','GS'),('柔性接口','1','PS'),('刚性接口','2','PS'),('焊接','3','PS'),('热熔','4','PS'),
('粘接','5','PS'),('其它','6','PS'),('焊接','1','RQ'),('热熔','2','RQ'),('法兰连接','3','RQ'),('其它','4','RQ');
CREATE TABLE jsunit(ID INTEGER PRIMARY KEY AUTOINCREMENT, mingcheng TEXT COLLATE NOCASE, bm TEXT COLLATE NOCASE);
CREATE TABLE tcunit(ID INTEGER PRIMARY KEY AUTOINCREMENT, mingcheng TEXT COLLATE NOCASE, bm TEXT COLLATE NOCASE);
INSERT INTO tcunit(bm) VALUES('T004');
CREATE TABLE status(ID INTEGER PRIMARY KEY AUTOINCREMENT, mingcheng TEXT COLLATE NOCASE, bm TEXT COLLATE NOCASE);
INSERT INTO status(mingcheng,bm) VALUES
('新建','0'),('改建','1'),('扩建','2'),('报废','3');
CREATE TABLE PointPosition(ID INTEGER PRIMARY KEY AUTOINCREMENT, mingcheng TEXT COLLATE NOCASE, bm TEXT COLLATE NOCASE);
INSERT INTO PointPosition(mingcheng,bm) VALUES
('人行道','1'),('车行道','2'),('辅道','3'),('绿化','4'),('其它','5');
CREATE TABLE DataSource(ID INTEGER PRIMARY KEY AUTOINCREMENT, mingcheng TEXT COLLATE NOCASE, bm TEXT COLLATE NOCASE);
INSERT INTO DataSource(mingcheng,bm) VALUES
('探测','1'),('施工图','2'),('竣工图','3'),('推测','4');
CREATE TABLE qtmjz(ID INTEGER PRIMARY KEY AUTOINCREMENT, zd TEXT COLLATE NOCASE, mingcheng TEXT COLLATE NOCASE, bm TEXT COLLATE NOCASE);
INSERT INTO qtmjz(zd,mingcheng,bm) VALUES
('LLong','非长输','0'),('LLong','长输','1'),('SType','非预埋','0'),('SType','预埋','1'),('Plan','非规划','0'),('Plan','按规划','1');
CREATE TABLE LastPRJInfo(ID INTEGER PRIMARY KEY AUTOINCREMENT, Prj_No TEXT COLLATE NOCASE, Prj_Name TEXT COLLATE NOCASE, TCUnit TEXT COLLATE NOCASE, Area TEXT COLLATE NOCASE, PCoord TEXT COLLATE NOCASE, ECoord TEXT COLLATE NOCASE, jsdwDM TEXT COLLATE NOCASE, KCUnit TEXT COLLATE NOCASE, SJUnit TEXT COLLATE NOCASE, SGUnit TEXT COLLATE NOCASE, dwmcDM TEXT COLLATE NOCASE, StartDate DATETIME, FinishDate DATETIME, Principal TEXT COLLATE NOCASE, Surveyor TEXT COLLATE NOCASE, Checker TEXT COLLATE NOCASE, SuperUnit TEXT COLLATE NOCASE, Supervisor TEXT COLLATE NOCASE);
INSERT INTO LastPRJInfo(Prj_No,Prj_Name,TCUnit,dwmcDM) VALUES
('2016B00801','地下管线普查工程','T004','T004');
CREATE TABLE ToSZCAD(ID INTEGER PRIMARY KEY AUTOINCREMENT, TbName TEXT COLLATE NOCASE, fieldName TEXT COLLATE NOCASE, att TEXT COLLATE NOCASE, cz TEXT COLLATE NOCASE);
