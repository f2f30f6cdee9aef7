-- Stand-in for the accounting program's database: the tables and columns that the program reads
-- or writes, for SQLite (the ADODB stand-in opens it through a Jet connection string).
-- Make the file with: sqlite3 tcu.db < stubs/tcu.sql
-- Each table's autonumber key comes first. As in Jet, Yes/No and number columns default to 0;
-- dates are kept as OADate numbers.

create table izmer (
  izmer_number INTEGER PRIMARY KEY,
  izmer_name VARCHAR(50)
);

create table kat (
  kat_number INTEGER PRIMARY KEY,
  kat_name VARCHAR(255),
  ext_kat_name VARCHAR(255),
  kat_image LONGBINARY
);

create table kat_agent (
  kat_agent_number INTEGER PRIMARY KEY,
  kat_number INT NOT NULL DEFAULT 0,
  point_number INT NOT NULL DEFAULT 0
);

create table cli_group (
  cli_group_number INTEGER PRIMARY KEY,
  cli_group_name VARCHAR(255),
  post BIT NOT NULL DEFAULT 0
);

create table articl (
  articl_number INTEGER PRIMARY KEY,
  articl_name VARCHAR(255)
);

create table point (
  point_number INTEGER PRIMARY KEY,
  name_point VARCHAR(255),
  post BIT NOT NULL DEFAULT 0,
  cli_group_number INT NOT NULL DEFAULT 0,
  address VARCHAR(255),
  telefon VARCHAR(50),
  email VARCHAR(100),
  fax VARCHAR(50),
  ind_num VARCHAR(50),
  saldo DOUBLE NOT NULL DEFAULT 0,
  kredit_on BIT NOT NULL DEFAULT 0,
  kredit DOUBLE NOT NULL DEFAULT 0,
  DayZadOn BIT NOT NULL DEFAULT 0,
  DayZad INT NOT NULL DEFAULT 0,
  discount_card_percent DOUBLE NOT NULL DEFAULT 0,
  discount_type INT NOT NULL DEFAULT 0,
  agent_only_selected_categories BIT NOT NULL DEFAULT 0,
  agent_use_routes BIT NOT NULL DEFAULT 0,
  co_articl_number INT NOT NULL DEFAULT 0,
  si_articl_number INT NOT NULL DEFAULT 0,
  pis_articl_number INT NOT NULL DEFAULT 0,
  cash_point_number INT NOT NULL DEFAULT 0,
  last_edit_date DATETIME
);

create table point_agent (
  point_agent_number INTEGER PRIMARY KEY,
  point_number INT NOT NULL DEFAULT 0,
  agent_number INT NOT NULL DEFAULT 0
);

create table delive_point (
  delive_point_number INTEGER PRIMARY KEY,
  point_number INT NOT NULL DEFAULT 0,
  delive_address VARCHAR(255)
);

create table route_agent (
  route_agent_number INTEGER PRIMARY KEY,
  route_number INT NOT NULL DEFAULT 0,
  point_number INT NOT NULL DEFAULT 0
);

create table route_point (
  route_point_number INTEGER PRIMARY KEY,
  route_number INT NOT NULL DEFAULT 0,
  delive_point_number INT NOT NULL DEFAULT 0
);

create table tovar (
  tovar_number INTEGER PRIMARY KEY,
  tovar_name VARCHAR(255),
  kat_number INT NOT NULL DEFAULT 0,
  izmer_number INT NOT NULL DEFAULT 0,
  tovar_type INT NOT NULL DEFAULT 0,
  articul VARCHAR(50),
  comment VARCHAR(255),
  tov_description TEXT,
  produced_by VARCHAR(255),
  ves DOUBLE NOT NULL DEFAULT 0,
  objem DOUBLE NOT NULL DEFAULT 0,
  kol_in_pak DOUBLE NOT NULL DEFAULT 0,
  kol_default DOUBLE NOT NULL DEFAULT 0,
  cena_rozn_sprav DOUBLE NOT NULL DEFAULT 0,
  cena_rozn_sprav_dol DOUBLE NOT NULL DEFAULT 0,
  cena_rozn2 DOUBLE NOT NULL DEFAULT 0,
  cena_rozn2_dol DOUBLE NOT NULL DEFAULT 0,
  cena_rozn3 DOUBLE NOT NULL DEFAULT 0,
  cena_rozn3_dol DOUBLE NOT NULL DEFAULT 0,
  cena_rozn4 DOUBLE NOT NULL DEFAULT 0,
  cena_rozn4_dol DOUBLE NOT NULL DEFAULT 0,
  cena_rozn5 DOUBLE NOT NULL DEFAULT 0,
  cena_rozn5_dol DOUBLE NOT NULL DEFAULT 0,
  tov_picture VARCHAR(255),
  image1 LONGBINARY,
  image1_cash LONGBINARY,
  last_edit_date DATETIME
);

create table tovar_code (
  tovar_code_number INTEGER PRIMARY KEY,
  tovar_number INT NOT NULL DEFAULT 0,
  tovar_bar_code VARCHAR(50),
  closed BIT NOT NULL DEFAULT 0,
  chk_disable BIT NOT NULL DEFAULT 0
);

create table reestr (
  reestr_number INTEGER PRIMARY KEY,
  tovar_number INT NOT NULL DEFAULT 0,
  point_number INT NOT NULL DEFAULT 0,
  kol DOUBLE NOT NULL DEFAULT 0,
  cena_rozn DOUBLE NOT NULL DEFAULT 0,
  cena_dol DOUBLE NOT NULL DEFAULT 0,
  last_edit_date DATETIME
);

create table nakl (
  nakl_number INTEGER PRIMARY KEY,
  doc_number VARCHAR(50),
  nakl_type INT NOT NULL DEFAULT 0,
  utv BIT NOT NULL DEFAULT 0,
  articl_number INT NOT NULL DEFAULT 0,
  point1_number INT NOT NULL DEFAULT 0,
  point2_number INT NOT NULL DEFAULT 0,
  delive_point_number INT NOT NULL DEFAULT 0,
  agent_number INT NOT NULL DEFAULT 0,
  date_nakl DATETIME,
  date_utv DATETIME,
  osn VARCHAR(255),
  prim VARCHAR(255),
  sum_rozn DOUBLE NOT NULL DEFAULT 0,
  sum_dol DOUBLE NOT NULL DEFAULT 0,
  sum_vzr DOUBLE NOT NULL DEFAULT 0,
  sum_opt DOUBLE NOT NULL DEFAULT 0,
  sum_opl DOUBLE NOT NULL DEFAULT 0,
  kurs DOUBLE NOT NULL DEFAULT 0,
  sys_kurs DOUBLE NOT NULL DEFAULT 0,
  cena_rozn_select INT NOT NULL DEFAULT 0,
  rash_prih BIT NOT NULL DEFAULT 0,
  nakl_rash DOUBLE NOT NULL DEFAULT 0,
  nakl_rash_dol DOUBLE NOT NULL DEFAULT 0,
  source_number INT NOT NULL DEFAULT 0,
  bundle_nakl_number INT NOT NULL DEFAULT 0,
  DocumentGuid VARCHAR(38),
  TopDocumentGuid VARCHAR(38)
);

create table list (
  list_number INTEGER PRIMARY KEY,
  nakl_number INT NOT NULL DEFAULT 0,
  tovar_number INT NOT NULL DEFAULT 0,
  reestr_number INT NOT NULL DEFAULT 0,
  kol DOUBLE NOT NULL DEFAULT 0,
  kol_current DOUBLE NOT NULL DEFAULT 0,
  kol_in_pak DOUBLE NOT NULL DEFAULT 0,
  kol_pak DOUBLE NOT NULL DEFAULT 0,
  kol_add DOUBLE NOT NULL DEFAULT 0,
  new_rest DOUBLE NOT NULL DEFAULT 0,
  cena_zak DOUBLE NOT NULL DEFAULT 0,
  cena_zak_dol DOUBLE NOT NULL DEFAULT 0,
  cena_opt DOUBLE NOT NULL DEFAULT 0,
  cena_opt_dol DOUBLE NOT NULL DEFAULT 0,
  cena_rozn DOUBLE NOT NULL DEFAULT 0,
  cena_dol DOUBLE NOT NULL DEFAULT 0,
  sum_skid DOUBLE NOT NULL DEFAULT 0,
  sum_skid_dol DOUBLE NOT NULL DEFAULT 0,
  volume DOUBLE NOT NULL DEFAULT 0,
  weight DOUBLE NOT NULL DEFAULT 0,
  tara BIT NOT NULL DEFAULT 0
);

create table tcu_par (
  tcu_par_number INTEGER PRIMARY KEY,
  param_name VARCHAR(255),
  param_type INT NOT NULL DEFAULT 0,
  text_value VARCHAR(255),
  bool_value BIT NOT NULL DEFAULT 0,
  long_value INT NOT NULL DEFAULT 0,
  double_value DOUBLE NOT NULL DEFAULT 0
);

create table recipe (
  recipe_number INTEGER PRIMARY KEY,
  tovar_number INT NOT NULL DEFAULT 0
);

create table recipe_list (
  recipe_list_number INTEGER PRIMARY KEY,
  recipe_number INT NOT NULL DEFAULT 0,
  tovar_number INT NOT NULL DEFAULT 0,
  kol DOUBLE NOT NULL DEFAULT 0
);

create table OrdersRedirection (
  OrdersRedirection_number INTEGER PRIMARY KEY,
  restaurant_number INT NOT NULL DEFAULT 0,
  point_number INT NOT NULL DEFAULT 0,
  tovar_number INT NOT NULL DEFAULT 0
);

create table location_list (
  location_list_number INTEGER PRIMARY KEY,
  agent_number INT NOT NULL DEFAULT 0,
  latitude DOUBLE NOT NULL DEFAULT 0,
  longitude DOUBLE NOT NULL DEFAULT 0,
  device_time DATETIME,
  server_time DATETIME,
  provider VARCHAR(50),
  accuracy DOUBLE NOT NULL DEFAULT 0,
  near_address VARCHAR(255),
  near_address_latitude DOUBLE NOT NULL DEFAULT 0,
  near_address_longitude DOUBLE NOT NULL DEFAULT 0,
  correction_service VARCHAR(50),
  LastModified DATETIME
);
