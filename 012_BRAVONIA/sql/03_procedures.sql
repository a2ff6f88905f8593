-- Stored procedures, as the pages call them through the provider (exec name args -> CALL name(args)).
DELIMITER //
-- The modules with whether the user holds each (1) or not (0).
CREATE PROCEDURE p_power(IN uid INT)
BEGIN
  SELECT m.module_id, m.module_name, CASE WHEN p.user_id IS NULL THEN 0 ELSE 1 END AS haspower
  FROM module m LEFT JOIN power p ON p.module_id = m.module_id AND p.user_id = uid
  ORDER BY m.module_order;
END //
DELIMITER ;
