-- Tables the component's queries name, with the columns it reads, filters or sorts on.
CREATE TABLE adcompany (compid varchar(20), compcode varchar(20), compname varchar(100));
CREATE TABLE adbranches (brancode int, brandesc varchar(100), iscancel int);
CREATE TABLE aduserbrans (userid varchar(50), brancode int, iscancel int);
CREATE TABLE adusers (userid varchar(50), username varchar(100), usertype varchar(5),
  salespers int, spercode varchar(20), defaultmodule varchar(20), edtdatealow int,
  reportlimitdays int, dashboardalow int, restrictedaccts int, dblimitbrancode int, dblimituserid int);
CREATE TABLE admenu (moduleid varchar(20), formtype varchar(5), menudesc varchar(100));
CREATE TABLE adsetup (brancode int, componentpath varchar(255), staxalow int, qtyalow int,
  qtycalow int, qtypalow int, inv_itembase varchar(20));
CREATE TABLE dmmast (vochtype varchar(10), vochno varchar(9), brancode int);
CREATE TABLE glmast (vochtype varchar(10), vochno varchar(9), brancode int);
CREATE TABLE glacctgroup (acctgroup varchar(50), iscancel int);
CREATE TABLE glaccttype (accttype varchar(50), iscancel int);
CREATE TABLE glcontrols (ctrlcode varchar(20), ctrldesc varchar(100), accttype varchar(50), iscancel int);
CREATE TABLE glaccts (brancode int, acctcode varchar(20), acctdesc varchar(100), accttype varchar(50),
  ctrldetl int, openamnt numeric(18,2), iscancel int);
CREATE TABLE gltran (brancode int, acctcode varchar(20), amount numeric(18,2), drcrsign int, iscancel int);
CREATE TABLE gltranlink (brancode int, dracctcode varchar(20), cracctcode varchar(20),
  dramount numeric(18,2), cramount numeric(18,2), iscancel int);
