-- BRAVONIA database on MariaDB (the stand-in for its SQL Server; server option lower_case_table_names=1).
-- Identity keys are AUTO_INCREMENT; money is DECIMAL(18,2); soft deletes keep -1 in the *_delete columns.
SET NAMES utf8mb4;
CREATE TABLE userinfo (user_id INT AUTO_INCREMENT PRIMARY KEY, username VARCHAR(50), password VARCHAR(100), userpower INT DEFAULT 0, user_delete INT DEFAULT 0);
CREATE TABLE module (module_id INT PRIMARY KEY, module_name VARCHAR(50), module_order INT);
CREATE TABLE power (user_id INT, module_id INT, PRIMARY KEY (user_id, module_id));
CREATE TABLE backupinfo (backupinfo_id INT AUTO_INCREMENT PRIMARY KEY, backupdate DATETIME, backuptype VARCHAR(10), user_id INT, remark VARCHAR(200));
CREATE TABLE Province (f_id INT AUTO_INCREMENT PRIMARY KEY, f_name VARCHAR(50), f_delete INT DEFAULT 0);
CREATE TABLE City (f_id INT AUTO_INCREMENT PRIMARY KEY, f_name VARCHAR(50), f_provinceid INT, f_delete INT DEFAULT 0);
CREATE TABLE Level (f_id INT AUTO_INCREMENT PRIMARY KEY, f_name VARCHAR(50), f_money DECIMAL(18,2), f_weight DECIMAL(18,2), f_delete INT DEFAULT 0);
CREATE TABLE Product (product_id INT AUTO_INCREMENT PRIMARY KEY, product_name VARCHAR(50), product_delete INT DEFAULT 0);
CREATE TABLE workshop (f_id INT AUTO_INCREMENT PRIMARY KEY, f_name VARCHAR(50), f_delete INT DEFAULT 0);
CREATE TABLE pworkshop (f_id INT AUTO_INCREMENT PRIMARY KEY, f_name VARCHAR(50), f_delete INT DEFAULT 0);
CREATE TABLE DeliverType (f_id INT AUTO_INCREMENT PRIMARY KEY, f_name VARCHAR(50), f_delete INT DEFAULT 0);
CREATE TABLE Manager (manager_id INT AUTO_INCREMENT PRIMARY KEY, manager_name VARCHAR(50), manager_no VARCHAR(50), manager_date DATETIME,
  manager_address VARCHAR(200), manager_pid VARCHAR(50), manager_tell VARCHAR(50), manager_area VARCHAR(100), manager_note VARCHAR(200), manager_delete INT DEFAULT 0);
CREATE TABLE Custom (custom_id INT AUTO_INCREMENT PRIMARY KEY, custom_no VARCHAR(50), custom_name VARCHAR(100), manager_id INT, custom_city INT, custom_level INT,
  custom_address VARCHAR(200), custom_moblie VARCHAR(50), custom_tele VARCHAR(50), custom_fax VARCHAR(50), custom_contactor VARCHAR(50),
  custom_busaddress VARCHAR(200), custom_mailaddress VARCHAR(200), max_ordernum DECIMAL(18,2) DEFAULT 0, custom_delete INT DEFAULT 0);
CREATE TABLE ContractType (contracttype_id INT AUTO_INCREMENT PRIMARY KEY, contracttype_name VARCHAR(50), contracttype_adduser INT, contracttype_describe VARCHAR(200), ContractType_delete INT DEFAULT 0);
CREATE TABLE Restriction (restriction_id INT AUTO_INCREMENT PRIMARY KEY, bounds DECIMAL(18,2), ltpolicy VARCHAR(200), gtpolicy VARCHAR(200));
CREATE TABLE Contract (contract_id INT AUTO_INCREMENT PRIMARY KEY, contract_no VARCHAR(50), custom_id INT, tip_date VARCHAR(20), contract_validate DATETIME, contracttype_id INT,
  haveContract INT, contract_text TEXT, contract_date DATETIME, restriction_id INT, maxmoney DECIMAL(18,2), isactive INT DEFAULT 1);
CREATE TABLE Orderlist (order_id INT AUTO_INCREMENT PRIMARY KEY, custom_id INT, manager_id INT, order_valid INT DEFAULT 0, order_kp VARCHAR(50), order_proval INT DEFAULT 0,
  user_id INT, order_date DATETIME, receive_date DATETIME, submit_date DATETIME, order_visual INT DEFAULT 0, order_delivery INT DEFAULT 0, order_task INT DEFAULT 0, order_produce INT DEFAULT 0);
CREATE TABLE OrderDetail (orderdetail_id INT AUTO_INCREMENT PRIMARY KEY, orderlist_id INT, product_id INT, product_size VARCHAR(50), product_color VARCHAR(50),
  product_weight DECIMAL(18,2), product_price DECIMAL(18,2), product_saleprice DECIMAL(18,2), product_uses VARCHAR(100), remark VARCHAR(200), submitdate DATETIME,
  product_workshop INT, task_flag INT DEFAULT 0, produce_flag INT DEFAULT 0, deliver_flag INT DEFAULT 0);
CREATE TABLE tasklist (task_id INT AUTO_INCREMENT PRIMARY KEY, task_no VARCHAR(50), task_date DATETIME, user_id INT);
CREATE TABLE taskdetail (taskdetail_id INT AUTO_INCREMENT PRIMARY KEY, task_id INT, orderdetail_id INT, task_number DECIMAL(18,2));
CREATE TABLE produce (produce_id INT AUTO_INCREMENT PRIMARY KEY, orderdetail_id INT, produce_weight DECIMAL(18,2), produce_number DECIMAL(18,2), produce_workshop INT, produce_date DATETIME, user_id INT);
CREATE TABLE DeliverList (deliver_id INT AUTO_INCREMENT PRIMARY KEY, deliver_no VARCHAR(50), custom_id INT, deliver_date DATETIME, delivertype_id INT, manager_id INT, deliver_proval INT DEFAULT 0);
CREATE TABLE DeliverDetail (deliverdetail_id INT AUTO_INCREMENT PRIMARY KEY, deliver_id INT, orderdetail_id INT, deliver_weight DECIMAL(18,2), deliver_num DECIMAL(18,2), deliver_workshop INT);
CREATE TABLE PayMent (payment_id INT AUTO_INCREMENT PRIMARY KEY, custom_id INT, manager_id INT, payment_money DECIMAL(18,2), payment_date DATETIME, remark VARCHAR(200));
CREATE TABLE HistoryArrearage (arrearage_id INT AUTO_INCREMENT PRIMARY KEY, custom_id INT, manager_id INT, arrearage_money DECIMAL(18,2), recorddate DATETIME, weight DECIMAL(18,2) DEFAULT 0, balance DECIMAL(18,2) DEFAULT 0);
CREATE TABLE Returnlist (list_id INT AUTO_INCREMENT PRIMARY KEY, custom_id INT, list_date DATETIME, list_visual INT DEFAULT 0, return_kp VARCHAR(50));
CREATE TABLE ReturnDetail (detail_id INT AUTO_INCREMENT PRIMARY KEY, returnlist_id INT, product_id INT, product_color VARCHAR(50), product_size VARCHAR(50), product_weight DECIMAL(18,2), product_price DECIMAL(18,2));
CREATE TABLE CompanyPlan (companyplan_id INT AUTO_INCREMENT PRIMARY KEY, product_id INT, companyplan_num DECIMAL(18,2), companyplan_year DATETIME, companyplan_date DATETIME);
CREATE TABLE PersonPlan (id INT AUTO_INCREMENT PRIMARY KEY, product_id INT, manager_id INT, personplan_num DECIMAL(18,2), personplan_month DATETIME, perlsonplan_date DATETIME);
CREATE TABLE PersonallPlan (id INT AUTO_INCREMENT PRIMARY KEY, manager_id INT, product_id INT, personallplan_num DECIMAL(18,2), personallplan_month DATETIME, personallplan_date DATETIME);
