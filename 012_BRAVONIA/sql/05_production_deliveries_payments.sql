-- Views and procedures of the production, delivery, payment and ledger pages.
CREATE VIEW v_orderinfo_all AS
  SELECT o.order_id, d.orderdetail_id, o.receive_date, c.custom_no, c.custom_name, c.custom_id, o.order_kp, p.product_name,
         d.product_color, d.product_size, d.product_weight, d.product_uses, IFNULL(d.submitdate, o.submit_date) AS submitdate, d.product_saleprice, o.order_valid,
         d.product_price, d.remark, o.order_visual, o.order_delivery, d.deliver_flag
  FROM Orderlist o JOIN OrderDetail d ON d.orderlist_id = o.order_id JOIN Custom c ON c.custom_id = o.custom_id
       LEFT JOIN Product p ON p.product_id = d.product_id;

CREATE VIEW v_orderfortask AS
  SELECT d.orderdetail_id, o.receive_date, o.order_date, d.product_workshop, c.custom_no, c.custom_name, d.product_id, p.product_name,
         d.product_color, d.product_size, d.product_weight, d.product_saleprice, d.product_price, o.order_kp, d.product_uses, d.remark,
         IFNULL(d.submitdate, o.submit_date) AS submitdate, IFNULL((SELECT SUM(t.task_number) FROM taskdetail t WHERE t.orderdetail_id = d.orderdetail_id), 0) AS task_num,
         o.user_id, d.product_workshop AS workshopid, d.task_flag
  FROM Orderlist o JOIN OrderDetail d ON d.orderlist_id = o.order_id JOIN Custom c ON c.custom_id = o.custom_id
       LEFT JOIN Product p ON p.product_id = d.product_id
  WHERE o.order_visual = 0 AND o.order_valid = 0;

CREATE VIEW v_orderforproduce AS
  SELECT f.*, IFNULL((SELECT SUM(r.produce_weight) FROM produce r WHERE r.orderdetail_id = f.orderdetail_id), 0) AS produce_num
  FROM v_orderfortask f WHERE f.task_num > 0;

CREATE VIEW v_task AS
  SELECT t.task_id, t.taskdetail_id, t.orderdetail_id, d.product_id, c.custom_no, c.custom_name, p.product_name, d.product_color, d.product_size,
         o.order_kp, t.task_number, d.product_saleprice, d.product_price, d.product_uses, d.remark, d.product_price AS task_postprice, IFNULL(d.submitdate, o.submit_date) AS submitdate
  FROM taskdetail t JOIN OrderDetail d ON d.orderdetail_id = t.orderdetail_id JOIN Orderlist o ON o.order_id = d.orderlist_id
       JOIN Custom c ON c.custom_id = o.custom_id LEFT JOIN Product p ON p.product_id = d.product_id;

CREATE VIEW v_tasklist AS
  SELECT l.task_id, l.task_no, l.task_date,
         (SELECT d.product_workshop FROM taskdetail t JOIN OrderDetail d ON d.orderdetail_id = t.orderdetail_id WHERE t.task_id = l.task_id LIMIT 1) AS workshopid,
         (SELECT w.f_name FROM taskdetail t JOIN OrderDetail d ON d.orderdetail_id = t.orderdetail_id JOIN workshop w ON w.f_id = d.product_workshop
           WHERE t.task_id = l.task_id LIMIT 1) AS task_workshoper,
         l.user_id
  FROM tasklist l;

CREATE VIEW v_producelist AS
  SELECT r.produce_id, r.orderdetail_id, o.receive_date, c.custom_no, c.custom_name, p.product_name, d.product_color, d.product_size, d.product_weight,
         o.order_kp, d.product_uses, IFNULL(d.submitdate, o.submit_date) AS submitdate, r.produce_workshop AS workshop_id, w.f_name AS produce_workshop, r.produce_weight, r.produce_number,
         r.produce_date, r.user_id
  FROM produce r JOIN OrderDetail d ON d.orderdetail_id = r.orderdetail_id JOIN Orderlist o ON o.order_id = d.orderlist_id
       JOIN Custom c ON c.custom_id = o.custom_id LEFT JOIN Product p ON p.product_id = d.product_id LEFT JOIN pworkshop w ON w.f_id = r.produce_workshop;

CREATE VIEW v_deliveryinfo AS
  SELECT l.deliver_id, l.deliver_no, l.custom_id, c.custom_no, c.custom_name, l.deliver_date, l.delivertype_id, l.manager_id, l.deliver_proval,
         d.orderdetail_id, d.deliver_weight, d.deliver_workshop
  FROM DeliverList l JOIN Custom c ON c.custom_id = l.custom_id LEFT JOIN DeliverDetail d ON d.deliver_id = l.deliver_id;

-- One row a delivered line.
CREATE VIEW v_dailydeliver AS
  SELECT d.deliverdetail_id, o.receive_date,
         (SELECT MAX(t.task_date) FROM taskdetail x JOIN tasklist t ON t.task_id = x.task_id WHERE x.orderdetail_id = od.orderdetail_id) AS task_date,
         c.custom_no, c.custom_name, p.product_name, od.product_color, od.product_size, od.product_weight, od.product_saleprice, od.product_price,
         IF(o.order_kp = '1', 'K', 'B') AS order_kb, od.product_uses, w.f_name AS workshop,
         IFNULL((SELECT SUM(r.produce_number) FROM produce r WHERE r.orderdetail_id = od.orderdetail_id), 0) AS produce_num,
         IFNULL((SELECT SUM(r.produce_weight) FROM produce r WHERE r.orderdetail_id = od.orderdetail_id), 0) AS produce_weight,
         (SELECT MAX(r.produce_date) FROM produce r WHERE r.orderdetail_id = od.orderdetail_id) AS produce_date,
         d.deliver_weight * od.product_saleprice AS deliver_balance, d.deliver_weight, l.deliver_date, t.f_name AS deliver_type, d.deliver_workshop,
         o.order_kp AS order_kpid
  FROM DeliverDetail d JOIN DeliverList l ON l.deliver_id = d.deliver_id JOIN OrderDetail od ON od.orderdetail_id = d.orderdetail_id
       JOIN Orderlist o ON o.order_id = od.orderlist_id JOIN Custom c ON c.custom_id = l.custom_id LEFT JOIN Product p ON p.product_id = od.product_id
       LEFT JOIN pworkshop w ON w.f_id = d.deliver_workshop LEFT JOIN DeliverType t ON t.f_id = l.delivertype_id
  WHERE l.deliver_proval = 1;

DELIMITER //
-- The customer's arrears on a day: the last record's running arrears up to that day.
CREATE FUNCTION f_arrearage(pcustom INT, pday DATE) RETURNS DECIMAL(18,2) READS SQL DATA
BEGIN
  RETURN IFNULL((SELECT arrearage_money FROM HistoryArrearage WHERE custom_id = pcustom AND DATE(recorddate) <= pday
                 ORDER BY recorddate DESC, arrearage_id DESC LIMIT 1), 0);
END //

-- A delivery note and its lines; an approved note's arrears record goes with it, and the records after it
-- lose its money.
CREATE PROCEDURE p_delDeliverList(IN pid INT)
BEGIN
  DECLARE approved INT;
  DECLARE pcustom INT;
  DECLARE pday DATETIME;
  DECLARE money DECIMAL(18,2);
  DECLARE record INT;
  SELECT deliver_proval, custom_id, deliver_date INTO approved, pcustom, pday FROM DeliverList WHERE deliver_id = pid;
  IF approved = 1 THEN
    SELECT IFNULL(SUM(d.deliver_weight * o.product_saleprice), 0) INTO money FROM DeliverDetail d JOIN OrderDetail o ON o.orderdetail_id = d.orderdetail_id WHERE d.deliver_id = pid;
    SELECT MIN(arrearage_id) INTO record FROM HistoryArrearage WHERE custom_id = pcustom AND recorddate = pday AND balance = money;
    IF record IS NOT NULL THEN
      DELETE FROM HistoryArrearage WHERE arrearage_id = record;
      UPDATE HistoryArrearage SET arrearage_money = arrearage_money - money WHERE custom_id = pcustom AND arrearage_id > record;
    END IF;
  END IF;
  DELETE FROM DeliverDetail WHERE deliver_id = pid;
  DELETE FROM DeliverList WHERE deliver_id = pid;
END //

-- A payment, and the customer's arrears record after it.
CREATE PROCEDURE p_savepayment(IN pcustom INT, IN pmanager INT, IN pdate DATETIME, IN pamount DECIMAL(18,2), IN premark VARCHAR(200))
BEGIN
  INSERT INTO PayMent (custom_id, manager_id, payment_money, payment_date, remark) VALUES (pcustom, pmanager, pamount, pdate, premark);
  INSERT INTO HistoryArrearage (custom_id, manager_id, arrearage_money, recorddate, weight, balance)
  VALUES (pcustom, pmanager, IFNULL((SELECT h.arrearage_money FROM HistoryArrearage h WHERE h.custom_id = pcustom ORDER BY h.arrearage_id DESC LIMIT 1), 0) - pamount, pdate, 0, 0);
END //

-- A payment goes, with the arrears record it added; the records after it owe its amount again. The records a
-- customer's payments of one day add (weight and balance 0) follow those payments in order; the customer's
-- first record, the opening arrears, is none of them.
CREATE PROCEDURE p_delpayment(IN pid INT)
BEGIN
  DECLARE pcustom INT;
  DECLARE pday DATETIME;
  DECLARE amount DECIMAL(18,2);
  DECLARE earlier INT;
  DECLARE record INT;
  SELECT custom_id, payment_date, payment_money INTO pcustom, pday, amount FROM PayMent WHERE payment_id = pid;
  SELECT COUNT(*) INTO earlier FROM PayMent WHERE custom_id = pcustom AND payment_date = pday AND payment_id < pid;
  SELECT arrearage_id INTO record FROM HistoryArrearage WHERE custom_id = pcustom AND recorddate = pday AND weight = 0 AND balance = 0
    AND arrearage_id > (SELECT MIN(arrearage_id) FROM HistoryArrearage WHERE custom_id = pcustom) ORDER BY arrearage_id LIMIT earlier, 1;
  IF record IS NOT NULL THEN
    DELETE FROM HistoryArrearage WHERE arrearage_id = record;
    UPDATE HistoryArrearage SET arrearage_money = arrearage_money + amount WHERE custom_id = pcustom AND arrearage_id > record;
  END IF;
  DELETE FROM PayMent WHERE payment_id = pid;
END //

-- A manager's customers: arrears at the end of the previous month, this month's weight, money and payments,
-- arrears at the month's end, and the year's sums up to each month end. Called within p_page_split
-- (@page_split_capture = 1) it leaves its rows in the temporary table page_split_result.
CREATE PROCEDURE p_custominfobymanager(IN pmonthend DATE, IN pprevend DATE, IN pmanager INT)
BEGIN
  DECLARE yearstart DATE DEFAULT MAKEDATE(YEAR(pmonthend), 1);
  DROP TEMPORARY TABLE IF EXISTS page_split_result;
  CREATE TEMPORARY TABLE page_split_result AS
  SELECT c.custom_id, c.custom_name,
    f_arrearage(c.custom_id, pprevend) AS lastarrearage_money,
    IFNULL((SELECT SUM(h.weight) FROM HistoryArrearage h WHERE h.custom_id = c.custom_id AND DATE(h.recorddate) > pprevend AND DATE(h.recorddate) <= pmonthend), 0) AS thismonthweight,
    IFNULL((SELECT SUM(h.balance) FROM HistoryArrearage h WHERE h.custom_id = c.custom_id AND DATE(h.recorddate) > pprevend AND DATE(h.recorddate) <= pmonthend), 0) AS thismonthbalance,
    IFNULL((SELECT SUM(p.payment_money) FROM PayMent p WHERE p.custom_id = c.custom_id AND DATE(p.payment_date) > pprevend AND DATE(p.payment_date) <= pmonthend), 0) AS thispaymoney,
    f_arrearage(c.custom_id, pmonthend) AS thisarrearage_money,
    IFNULL((SELECT SUM(h.weight) FROM HistoryArrearage h WHERE h.custom_id = c.custom_id AND DATE(h.recorddate) >= yearstart AND DATE(h.recorddate) <= pprevend), 0) AS lastsumweight,
    IFNULL((SELECT SUM(h.weight) FROM HistoryArrearage h WHERE h.custom_id = c.custom_id AND DATE(h.recorddate) >= yearstart AND DATE(h.recorddate) <= pmonthend), 0) AS thissumweight,
    IFNULL((SELECT SUM(h.balance) FROM HistoryArrearage h WHERE h.custom_id = c.custom_id AND DATE(h.recorddate) >= yearstart AND DATE(h.recorddate) <= pprevend), 0) AS lastsumbalance,
    IFNULL((SELECT SUM(h.balance) FROM HistoryArrearage h WHERE h.custom_id = c.custom_id AND DATE(h.recorddate) >= yearstart AND DATE(h.recorddate) <= pmonthend), 0) AS thissumbalance,
    IFNULL((SELECT SUM(p.payment_money) FROM PayMent p WHERE p.custom_id = c.custom_id AND DATE(p.payment_date) >= yearstart AND DATE(p.payment_date) <= pprevend), 0) AS lastsumpaymoney,
    IFNULL((SELECT SUM(p.payment_money) FROM PayMent p WHERE p.custom_id = c.custom_id AND DATE(p.payment_date) >= yearstart AND DATE(p.payment_date) <= pmonthend), 0) AS thissumpaymoney
  FROM Custom c WHERE c.manager_id = pmanager AND c.custom_delete = 0 ORDER BY c.custom_id;
  IF IFNULL(@page_split_capture, 0) = 0 THEN SELECT * FROM page_split_result; END IF;
END //
DELIMITER ;

DELIMITER //
-- Sales report per manager for the month of pdate: arrears at the end of last year and of last month,
-- this month's weight, money, payments and closing arrears, last month's and the year's sums. Within
-- p_page_split (@page_split_capture = 1) the rows stay in the temporary table page_split_result.
CREATE PROCEDURE p_salereport(IN pdate DATE)
BEGIN
  DECLARE monthstart DATE DEFAULT DATE_FORMAT(pdate, '%Y-%m-01');
  DECLARE monthend DATE DEFAULT LAST_DAY(pdate);
  DECLARE lastmonthstart DATE DEFAULT DATE_SUB(DATE_FORMAT(pdate, '%Y-%m-01'), INTERVAL 1 MONTH);
  DECLARE yearstart DATE DEFAULT MAKEDATE(YEAR(pdate), 1);
  DROP TEMPORARY TABLE IF EXISTS page_split_result;
  CREATE TEMPORARY TABLE page_split_result AS
  SELECT m.manager_id, m.manager_name,
    IFNULL((SELECT SUM(f_arrearage(c.custom_id, DATE_SUB(yearstart, INTERVAL 1 DAY))) FROM Custom c WHERE c.manager_id = m.manager_id), 0) AS year_arrears,
    IFNULL((SELECT SUM(f_arrearage(c.custom_id, DATE_SUB(monthstart, INTERVAL 1 DAY))) FROM Custom c WHERE c.manager_id = m.manager_id), 0) AS lastmonth_arrears,
    IFNULL((SELECT SUM(h.weight) FROM HistoryArrearage h WHERE h.manager_id = m.manager_id AND DATE(h.recorddate) BETWEEN monthstart AND monthend), 0) AS thismonth_weight,
    IFNULL((SELECT SUM(h.balance) FROM HistoryArrearage h WHERE h.manager_id = m.manager_id AND DATE(h.recorddate) BETWEEN monthstart AND monthend), 0) AS thismonth_balance,
    IFNULL((SELECT SUM(p.payment_money) FROM PayMent p WHERE p.manager_id = m.manager_id AND DATE(p.payment_date) BETWEEN monthstart AND monthend), 0) AS thismonth_payment,
    IFNULL((SELECT SUM(f_arrearage(c.custom_id, monthend)) FROM Custom c WHERE c.manager_id = m.manager_id), 0) AS thismonth_arrears,
    IFNULL((SELECT SUM(h.weight) FROM HistoryArrearage h WHERE h.manager_id = m.manager_id AND h.recorddate >= lastmonthstart AND h.recorddate < monthstart), 0) AS lastmonth_weight,
    IFNULL((SELECT SUM(h.weight) FROM HistoryArrearage h WHERE h.manager_id = m.manager_id AND h.recorddate >= yearstart AND DATE(h.recorddate) <= monthend), 0) AS year_weight,
    IFNULL((SELECT SUM(h.balance) FROM HistoryArrearage h WHERE h.manager_id = m.manager_id AND h.recorddate >= lastmonthstart AND h.recorddate < monthstart), 0) AS lastmonth_balance,
    IFNULL((SELECT SUM(h.balance) FROM HistoryArrearage h WHERE h.manager_id = m.manager_id AND h.recorddate >= yearstart AND DATE(h.recorddate) <= monthend), 0) AS year_balance,
    IFNULL((SELECT SUM(p.payment_money) FROM PayMent p WHERE p.manager_id = m.manager_id AND p.payment_date >= lastmonthstart AND p.payment_date < monthstart), 0) AS lastmonth_payment,
    IFNULL((SELECT SUM(p.payment_money) FROM PayMent p WHERE p.manager_id = m.manager_id AND p.payment_date >= yearstart AND DATE(p.payment_date) <= monthend), 0) AS year_payment
  FROM Manager m WHERE m.manager_delete = 0 ORDER BY m.manager_id;
  IF IFNULL(@page_split_capture, 0) = 0 THEN SELECT * FROM page_split_result; END IF;
END //
DELIMITER ;
