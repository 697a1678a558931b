-- The tables that the Lab Result module reads.
CREATE TABLE hospital (ho_code varchar(10) PRIMARY KEY, ho_name varchar(100) NOT NULL,
  ho_address1 varchar(100) NOT NULL DEFAULT '', ho_address2 varchar(100) NOT NULL DEFAULT '',
  ho_address3 varchar(100) NOT NULL DEFAULT '', ho_address4 varchar(100) NOT NULL DEFAULT '',
  central_hospital boolean NOT NULL DEFAULT false, login_validity_interval int NOT NULL DEFAULT 20);
CREATE TABLE multi_hospital (mh_code varchar(10) PRIMARY KEY, mh_name varchar(100) NOT NULL,
  mh_address1 varchar(100), mh_address2 varchar(100), mh_address3 varchar(100), mh_address4 varchar(100));
CREATE TABLE doctor (do_code varchar(10) PRIMARY KEY, doc_name varchar(100) NOT NULL);
CREATE TABLE users (user_code varchar(10) PRIMARY KEY, user_name varchar(50) NOT NULL, ho_code varchar(10) NOT NULL, do_code varchar(10));
CREATE TABLE marked_doctor (user_code varchar(10), do_code varchar(10), PRIMARY KEY (user_code, do_code));
CREATE TABLE lab_outlet (ho_code varchar(10), ou_code varchar(10), is_default boolean NOT NULL DEFAULT false,
  groupwise_view char(1) NOT NULL DEFAULT 'N', backdays int NOT NULL DEFAULT 0, PRIMARY KEY (ho_code, ou_code));
CREATE TABLE lab_bill_counter (ho_code varchar(10), ou_code varchar(10), lbc_counter varchar(10), PRIMARY KEY (ho_code, ou_code, lbc_counter));
CREATE TABLE module (modl_code varchar(10) PRIMARY KEY, modl_name varchar(100));
CREATE TABLE menu_group (group_id int PRIMARY KEY, group_name varchar(100) NOT NULL);
-- menu_type: E entry, S rights; menu_position: MM side menu, TM top menu.
CREATE TABLE menu (menu_id int PRIMARY KEY, menu_name varchar(100) NOT NULL, menu_url varchar(200), group_id int,
  report_code int DEFAULT 0, module varchar(10) NOT NULL, menu_type char(1) NOT NULL, menu_position varchar(2) NOT NULL DEFAULT '',
  wmc_toolbutton char(1) NOT NULL DEFAULT 'N', cmenu_uniqueid varchar(50));
CREATE TABLE user_menu (ho_code varchar(10), user_code varchar(10), menu_id int, PRIMARY KEY (ho_code, user_code, menu_id));
