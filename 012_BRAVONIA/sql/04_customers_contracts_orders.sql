-- Views and procedures of the customer, contract, reminder and order pages.
-- HistoryArrearage keeps each customer's running arrears: every record (opening arrears, an approved
-- delivery note, a payment) holds in arrearage_money the arrears after it, in weight and balance what it adds.
CREATE VIEW v_customerinfo AS
  SELECT c.custom_id, c.custom_no, c.custom_name, p.f_id AS f_Pid, p.f_name AS f_Pname, c.custom_city, ci.f_name AS f_Cname,
         c.custom_moblie, c.custom_tele, c.custom_fax, c.custom_contactor, c.custom_address, c.custom_busaddress, c.custom_mailaddress,
         c.manager_id, c.custom_level, l.f_name AS f_lname, c.max_ordernum
  FROM Custom c LEFT JOIN City ci ON ci.f_id = c.custom_city LEFT JOIN Province p ON p.f_id = ci.f_provinceid
       LEFT JOIN Level l ON l.f_id = c.custom_level
  WHERE c.custom_delete = 0;

CREATE VIEW v_arrearage AS
  SELECT c.custom_id,
         IFNULL((SELECT h.arrearage_money FROM HistoryArrearage h WHERE h.custom_id = c.custom_id ORDER BY h.recorddate DESC, h.arrearage_id DESC LIMIT 1), 0) AS arrearage_money,
         (SELECT MAX(h.recorddate) FROM HistoryArrearage h WHERE h.custom_id = c.custom_id) AS lastdate
  FROM Custom c;

-- Reminders: customers in arrears under an active contract; tipdate (yyyyMMdd) is the next date on the
-- contract's day of the month (this month's, or next month's once it has passed), or a fixed-term
-- contract's (type 5) own date.
CREATE VIEW v_tipdatedata AS
  SELECT c.custom_id, c.custom_name, c.manager_id AS oldmanagerid, a.arrearage_money, c.custom_tele, t.contract_id,
         DATE_FORMAT(IF(t.contracttype_id = 5, CAST(t.tip_date AS DATE),
           DATE_FORMAT(CURDATE(), '%Y-%m-01') + INTERVAL (DAY(CURDATE()) > t.tip_date) MONTH + INTERVAL (t.tip_date - 1) DAY), '%Y%m%d') AS tipdate,
         t.contracttype_id, t.maxmoney
  FROM Custom c JOIN v_arrearage a ON a.custom_id = c.custom_id JOIN Contract t ON t.custom_id = c.custom_id AND t.isactive = 1
  WHERE c.custom_delete = 0;

CREATE VIEW v_orderinfo AS
  SELECT o.order_id, d.orderdetail_id, o.receive_date, c.custom_no, c.custom_name, c.custom_id, o.order_kp, p.product_name,
         d.product_color, d.product_size, d.product_weight, d.product_uses, IFNULL(d.submitdate, o.submit_date) AS submitdate, d.product_saleprice, o.order_valid
  FROM Orderlist o JOIN OrderDetail d ON d.orderlist_id = o.order_id JOIN Custom c ON c.custom_id = o.custom_id
       LEFT JOIN Product p ON p.product_id = d.product_id
  WHERE o.order_visual = 0;

DELIMITER //
-- The paged query: an empty table of its columns, the page of rows, and the count of all rows. A paged
-- report procedure (CALL …) leaves its rows in the temporary table page_split_result instead.
CREATE PROCEDURE p_page_split(IN psql LONGTEXT, IN ppage INT, IN prows INT)
BEGIN
  DECLARE q LONGTEXT DEFAULT TRIM(TRAILING ';' FROM TRIM(TRAILING '\n' FROM TRIM(psql)));
  IF UPPER(LEFT(q, 5)) = 'CALL ' THEN
    SET @page_split_capture = 1, @q = q;
    PREPARE s FROM @q; EXECUTE s; DEALLOCATE PREPARE s;
    SET @page_split_capture = 0;
    SET q = 'SELECT * FROM page_split_result';
  END IF;
  SET @q = CONCAT(q, ' LIMIT 0');
  PREPARE s FROM @q; EXECUTE s; DEALLOCATE PREPARE s;
  SET @q = CONCAT(q, ' LIMIT ', GREATEST(ppage - 1, 0) * prows, ', ', prows);
  PREPARE s FROM @q; EXECUTE s; DEALLOCATE PREPARE s;
  SET @q = CONCAT('SELECT COUNT(*) FROM (', q, ') AS page_split_rows');
  PREPARE s FROM @q; EXECUTE s; DEALLOCATE PREPARE s;
END //

-- A new customer with its opening arrears; answers the new customer's id.
CREATE PROCEDURE p_savecustomer(IN pmanager VARCHAR(20), IN pno VARCHAR(50), IN pname VARCHAR(100), IN pcity VARCHAR(20), IN plevel VARCHAR(20),
  IN pcontactor VARCHAR(50), IN pmobile VARCHAR(50), IN ptele VARCHAR(50), IN pfax VARCHAR(50), IN parrearage VARCHAR(30), IN paddress VARCHAR(200),
  IN pbusaddress VARCHAR(200), IN pmailaddress VARCHAR(200), IN pmaxordernum VARCHAR(30))
BEGIN
  DECLARE newid INT;
  INSERT INTO Custom (custom_no, custom_name, manager_id, custom_city, custom_level, custom_address, custom_moblie, custom_tele, custom_fax,
                      custom_contactor, custom_busaddress, custom_mailaddress, max_ordernum)
  VALUES (pno, pname, pmanager, pcity, plevel, paddress, pmobile, ptele, pfax, pcontactor, pbusaddress, pmailaddress, IF(pmaxordernum = '', 0, pmaxordernum));
  SET newid = LAST_INSERT_ID();
  INSERT INTO HistoryArrearage (custom_id, manager_id, arrearage_money, recorddate, weight, balance)
  VALUES (newid, pmanager, IF(parrearage = '', 0, parrearage), CURDATE(), 0, 0);
  SELECT newid;
END //

-- The customer's level: the first level (list 'id/weight' by weight, highest first) whose weight the
-- customer's delivered weight this year reaches.
CREATE PROCEDURE p_getcustomerlevel(IN pcustom INT, IN plevels VARCHAR(2000), IN pitem VARCHAR(5), IN pfield VARCHAR(5))
BEGIN
  DECLARE total DECIMAL(18,2);
  DECLARE rest VARCHAR(2000) DEFAULT plevels;
  DECLARE item VARCHAR(100);
  DECLARE chosen INT DEFAULT NULL;
  SELECT IFNULL(SUM(d.deliver_weight), 0) INTO total FROM DeliverDetail d JOIN DeliverList l ON l.deliver_id = d.deliver_id
   WHERE l.custom_id = pcustom AND l.deliver_proval = 1 AND YEAR(l.deliver_date) = YEAR(NOW());
  WHILE rest <> '' AND chosen IS NULL DO
    SET item = SUBSTRING_INDEX(rest, pitem, 1);
    SET rest = IF(LOCATE(pitem, rest) > 0, SUBSTRING(rest, LOCATE(pitem, rest) + CHAR_LENGTH(pitem)), '');
    IF total >= CAST(SUBSTRING_INDEX(item, pfield, -1) AS DECIMAL(18,2)) THEN
      SET chosen = CAST(SUBSTRING_INDEX(item, pfield, 1) AS UNSIGNED);
    END IF;
  END WHILE;
  IF chosen IS NOT NULL THEN UPDATE Custom SET custom_level = chosen WHERE custom_id = pcustom; END IF;
END //
DELIMITER ;
