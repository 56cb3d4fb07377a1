-- Tables of the purchase receipt form, for MariaDB started with lower-case-table-names=1.
-- entrdate, updtdate and cancdate hold the text the form writes into them.
create table if not exists glbranch (
  brancode int not null primary key, branname varchar(100), iscancel int default 0);

create table if not exists glaccts (
  brancode int not null, acctcode varchar(30) not null, acctdesc varchar(100), telno varchar(50), strno varchar(50),
  primary key (brancode, acctcode));

create table if not exists glmast (
  brancode int not null, vochtype varchar(10) not null, vochno varchar(30) not null, vochdate date,
  refno varchar(50), refdate date, remarks varchar(500), remarksheading varchar(100),
  corrcode varchar(30), corrdesc varchar(100), prtyname varchar(100), address varchar(200), telno varchar(50),
  locacode int, locadesc varchar(100), locaprefix varchar(10), porno varchar(200),
  cartamnt decimal(18,2), invdisca decimal(18,2), invdiscp decimal(9,2),
  shipterms varchar(100), shipmethod varchar(100), payterms varchar(100), deliverydate date, deliveryplace varchar(100),
  docstatus varchar(10), iscancel int default 0, cancuser varchar(30), cancdate varchar(20),
  entruser varchar(30), entrdate varchar(20), updtuser varchar(30), updtdate varchar(20),
  primary key (brancode, vochtype, vochno));

-- Lines of stock documents; a saved document's old lines are marked cancelled, then deleted.
create table if not exists ictran (
  brancode int not null, vochtype varchar(10) not null, vochno varchar(30) not null, tranno int not null,
  vochdate date, locacode int, itemcode int, itemdesc varchar(200),
  porqty decimal(18,3), qty decimal(18,3), qtyc decimal(18,3), qtyp decimal(18,3), rate decimal(18,4), amount decimal(18,2),
  discpct decimal(9,2), discamnt decimal(18,2), staxpct decimal(9,2), staxamnt decimal(18,2), netamnt decimal(18,2),
  invdiscp decimal(9,2), invdisca decimal(18,2),
  calccost int, costqty decimal(18,3), costrate decimal(18,4), costamnt decimal(18,2),
  stcktran int, drcrtype char(1), drcrsign int, drqty decimal(18,3), dramount decimal(18,2), crqty decimal(18,3), cramount decimal(18,2),
  porno varchar(200), itemremarks varchar(200), batchid varchar(200), iscancel int default 0,
  key (brancode, vochtype, vochno), key (itemcode));

create table if not exists gltran (
  brancode int not null, vochtype varchar(10) not null, vochno varchar(30) not null, tranno int, vochdate date,
  acctcode varchar(30), dramount decimal(18,2), cramount decimal(18,2), iscancel int default 0,
  key (brancode, vochtype, vochno));

create table if not exists icitembrands (
  brandcode int not null primary key, branddesc varchar(100));

create table if not exists icitems (
  itemcode int not null primary key, itemdesc varchar(200), packsize int, pkngunit varchar(20), measunit varchar(20),
  staxpct decimal(9,2), purcprice decimal(18,4), brandcode int, iscancel int default 0, inactive int default 0);

-- Stores; acctcode is the store's stock account.
create table if not exists icloca (
  locacode int not null primary key, brancode int, locadesc varchar(100), locaprefix varchar(10), acctcode varchar(30),
  iscancel int default 0, inactive int default 0);

-- Batches a document brings in, and the documents that later take from them.
create table if not exists icbatchmast (
  brancode int not null, vochtype varchar(10) not null, vochno varchar(30) not null, vochdate date, tranno int,
  locacode int, itemcode int, batchid varchar(200), batchqty decimal(18,3), batchrate decimal(18,4), batchamnt decimal(18,2),
  iscancel int default 0, key (brancode, vochtype, vochno));

create table if not exists icbatchtran (
  brancode int not null, vochtype varchar(10) not null, vochno varchar(30) not null, vochdate date, tranno int,
  locacode int, itemcode int, batchid varchar(200), batchqty decimal(18,3),
  iscancel int default 0, key (brancode, vochtype, vochno), key (itemcode, batchid));
