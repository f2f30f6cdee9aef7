-- The accounting data that the tests start from; dates are OADate numbers relative to today.
insert into izmer values (1, 'pcs'), (2, 'kg');
insert into kat (kat_number, kat_name, ext_kat_name) values (1, 'Drinks', 'Food/Drinks'), (2, 'Bread', 'Food/Bread');
insert into cli_group values (1, 'Shops', -1), (2, 'Cafes', -1);
-- 10: an agent; 12: an agent of selected categories; 13: an agent on routes; 20: the agents' warehouse;
-- 30, 31: contractors; 40: a restaurant hall; 50: a cash desk.
insert into point (point_number, name_point, post, cli_group_number, address, telefon, saldo, kredit_on, kredit, co_articl_number, cash_point_number, agent_only_selected_categories, agent_use_routes) values
  (10, 'Agent Smith', 0, 0, null, null, 0, 0, 0, 3, 50, 0, 0),
  (12, 'Agent Brown', 0, 0, null, null, 0, 0, 0, 0, 0, -1, 0),
  (13, 'Agent Jones', 0, 0, null, null, 0, 0, 0, 0, 0, 0, -1),
  (20, 'Warehouse', 0, 0, null, null, 0, 0, 0, 0, 0, 0, 0),
  (30, 'Shop A', -1, 1, 'Main street 1', '555-1', 120.5, -1, 1000, 0, 0, 0, 0),
  (31, 'Cafe B', -1, 2, 'Side street 2', '555-2', 0, 0, 0, 0, 0, 0, 0),
  (40, 'Hall', 0, 0, null, null, 0, 0, 0, 0, 0, 0, 0),
  (50, 'Cash desk', 0, 0, null, null, 0, 0, 0, 0, 0, 0, 0);
update point set last_edit_date = julianday('now', 'localtime') - 2415018.5 where point_number = 30;
insert into point_agent (point_number, agent_number) values (20, 10), (20, 12), (20, 13);
insert into kat_agent (kat_number, point_number) values (1, 12);
insert into delive_point values (1, 30, 'Main street 1'), (2, 30, 'Main street 1, back door'), (3, 40, 'Table 1'), (4, 40, 'Table 2'), (5, 31, 'Side street 2');
insert into route_agent (route_number, point_number) values (7, 13);
insert into route_point (route_number, delive_point_number) values (7, 5);
insert into tovar (tovar_number, tovar_name, kat_number, izmer_number, articul, cena_rozn_sprav, cena_rozn2, kol_in_pak, last_edit_date) values
  (1, 'Cola', 1, 1, 'C1', 2.5, 2.4, 6, julianday('now', 'localtime') - 2415018.5),
  (2, 'Rye bread', 2, 1, 'B2', 1.2, 1.1, 1, julianday('now', 'localtime') - 2415018.5 - 400),
  (3, 'Milk', 1, 1, 'M3', 0.95, 0.9, 1, julianday('now', 'localtime') - 2415018.5 - 400);
insert into tovar_code (tovar_number, tovar_bar_code, closed) values (1, '4820000000011', 0), (2, '4820000000028', 0), (2, '4820000000099', -1);
insert into reestr (reestr_number, tovar_number, point_number, kol, cena_rozn) values (1, 1, 20, 100, 2.5), (2, 2, 20, 50, 1.2), (3, 3, 20, 0, 0.95);
-- Approved documents of Shop A: a sale yesterday by agent 10, a sale by another agent, and one of 60 days ago.
insert into nakl (nakl_number, doc_number, nakl_type, utv, point1_number, point2_number, agent_number, date_utv, date_nakl, sum_vzr, sum_opl, sum_opt, osn) values
  (1, 'N1', 0, -1, 20, 30, 10, julianday(date('now', 'localtime')) - 2415018.5 - 1, julianday(date('now', 'localtime')) - 2415018.5 - 1, 25, 5, 20, 'Sale'),
  (2, 'N2', 0, -1, 20, 30, 99, julianday(date('now', 'localtime')) - 2415018.5 - 2, julianday(date('now', 'localtime')) - 2415018.5 - 2, 7, 0, 6, 'Sale'),
  (3, 'N3', 0, -1, 20, 30, 10, julianday(date('now', 'localtime')) - 2415018.5 - 60, julianday(date('now', 'localtime')) - 2415018.5 - 60, 9, 0, 8, 'Sale');
insert into list (list_number, nakl_number, tovar_number, kol, cena_rozn, cena_opt) values (1, 1, 1, 10, 2.5, 2);
insert into OrdersRedirection (restaurant_number, point_number, tovar_number) values (40, 20, 1), (40, 20, 2);
insert into recipe values (1, 1);
insert into recipe_list (recipe_number, tovar_number, kol) values (1, 2, 0.5);
