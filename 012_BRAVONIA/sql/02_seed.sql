-- Seed data enough for every job: a user with full power, two managers, provinces and cities, levels,
-- products, workshops, delivery types, contract types 1 to 5 and the modules behind p_power.
SET NAMES utf8mb4;
INSERT INTO module VALUES (1,'客户档案',1),(2,'合同管理',2),(3,'订单管理',3),(4,'生产任务',4),(5,'生产统计',5),(6,'发货管理',6),
  (7,'回款管理',7),(8,'销售计划',8),(9,'销售报表',9),(10,'数据字典',10),(11,'权限管理',11),(12,'数据备份',12);
INSERT INTO userinfo (user_id, username, password, userpower, user_delete) VALUES (1,'admin','MjKiiIyPklhspUztz54pjg==:mhLmQYgYFbETDcd/w0Hgv+nJKIc=',1,0),
  (2,'zhangsan','56skM5kx9s+Oouv6RXi/Iw==:xzSOb7UAhWijwXFLUHqZ/Li5PYY=',0,0);
INSERT INTO power SELECT 1, module_id FROM module;
INSERT INTO power VALUES (2,1),(2,3);
INSERT INTO Manager (manager_id, manager_name, manager_no, manager_date, manager_address, manager_pid, manager_tell, manager_area, manager_note)
  VALUES (1,'王经理','M001','2020-03-01','杭州市西湖区','330100198001010011','13800000001','华东','') ,(2,'李经理','M002','2021-06-15','南京市鼓楼区','320100198502020022','13800000002','华东','');
INSERT INTO Province (f_id, f_name) VALUES (1,'浙江省'),(2,'江苏省');
INSERT INTO City (f_id, f_name, f_provinceid) VALUES (1,'杭州市',1),(2,'宁波市',1),(3,'南京市',2),(4,'苏州市',2);
INSERT INTO Level (f_id, f_name, f_money, f_weight) VALUES (1,'A级',500000,300),(2,'B级',200000,100),(3,'C级',0,0);
INSERT INTO Product (product_id, product_name) VALUES (1,'涤纶长丝'),(2,'锦纶短纤'),(3,'氨纶包覆纱');
INSERT INTO workshop (f_id, f_name) VALUES (1,'纺丝车间'),(2,'加弹车间');
INSERT INTO pworkshop (f_id, f_name) VALUES (1,'一号生产线'),(2,'二号生产线');
INSERT INTO DeliverType (f_id, f_name) VALUES (1,'自提'),(2,'送货');
INSERT INTO ContractType (contracttype_id, contracttype_name, contracttype_adduser, contracttype_describe) VALUES
  (1,'普通合同',1,''),(2,'备案合同',1,'按额度备案'),(3,'保证金合同',1,'按保证金控制'),(4,'框架合同',1,''),(5,'限期合同',1,'到期失效');
