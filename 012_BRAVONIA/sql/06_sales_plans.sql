-- Views of the sales, plan, plan board and chart pages. Sales are the approved delivery notes' weights.
CREATE VIEW v_manager AS
  SELECT 0 AS manager_id, '远航集团' AS manager_name
  UNION ALL SELECT manager_id, manager_name FROM Manager WHERE manager_delete = 0;

CREATE VIEW v_sale AS
  SELECT l.manager_id, m.manager_name, od.product_id, p.product_name, d.deliver_weight AS product_weight, l.deliver_date
  FROM DeliverDetail d JOIN DeliverList l ON l.deliver_id = d.deliver_id JOIN OrderDetail od ON od.orderdetail_id = d.orderdetail_id
       LEFT JOIN Product p ON p.product_id = od.product_id LEFT JOIN Manager m ON m.manager_id = l.manager_id
  WHERE l.deliver_proval = 1;

-- A manager's sales per product and month (deliver_date 'yyyy-M'), and the month's total (product -1).
CREATE VIEW v_salesub AS
  SELECT product_id, product_name, SUM(product_weight) AS deliver_weight, manager_id, CONCAT(YEAR(deliver_date), '-', MONTH(deliver_date)) AS deliver_date
  FROM v_sale GROUP BY product_id, product_name, manager_id, YEAR(deliver_date), MONTH(deliver_date);
CREATE VIEW v_salesum AS
  SELECT -1 AS product_id, '总销售' AS product_name, SUM(product_weight) AS deliver_weight, manager_id, CONCAT(YEAR(deliver_date), '-', MONTH(deliver_date)) AS deliver_date
  FROM v_sale GROUP BY manager_id, YEAR(deliver_date), MONTH(deliver_date);

-- The company's sales per product and year (deliver_date the year), and the year's total (product -1).
CREATE VIEW v_companysalesub AS
  SELECT product_id, product_name, SUM(product_weight) AS deliver_weight, YEAR(deliver_date) AS deliver_date
  FROM v_sale GROUP BY product_id, product_name, YEAR(deliver_date);
CREATE VIEW v_companysalesum AS
  SELECT -1 AS product_id, '总销售' AS product_name, SUM(product_weight) AS deliver_weight, YEAR(deliver_date) AS deliver_date
  FROM v_sale GROUP BY YEAR(deliver_date);

-- This year's plans of a manager: per product and month (v_plansub), and the month's total plan (v_planall, product -1).
CREATE VIEW v_plansub AS
  SELECT manager_id, product_id, MONTH(personplan_month) AS plan_month, personplan_num AS plan_num, id AS plan_id
  FROM PersonPlan WHERE YEAR(personplan_month) = YEAR(NOW());
CREATE VIEW v_planall AS
  SELECT manager_id, -1 AS product_id, MONTH(personallplan_month) AS plan_month, personallplan_num AS plan_num, id AS plan_id
  FROM PersonallPlan WHERE YEAR(personallplan_month) = YEAR(NOW());

CREATE VIEW v_companyplan AS
  SELECT c.companyplan_id, c.product_id, p.product_name, c.companyplan_num, c.companyplan_year
  FROM CompanyPlan c LEFT JOIN Product p ON p.product_id = c.product_id;
