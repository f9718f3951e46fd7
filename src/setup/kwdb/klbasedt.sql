-- Schema and data of the database klbasedt, the insurer's database that KWSETUP restores and
-- renames kl<insurer number>. The dump klbasedt beside this file was made from it:
--   createdb -T template0 -E UTF8 --locale=C klbasedt; psql -d klbasedt -f klbasedt.sql
--   pg_dump -Fc -f klbasedt klbasedt
-- The role kokuho (CRTROLE.sql) must exist.

-- The prefectures by their number.
CREATE TABLE 都道府県ﾏｽﾀ (
    tcd integer PRIMARY KEY,
    tnm varchar(10) NOT NULL
);
INSERT INTO 都道府県ﾏｽﾀ VALUES
    (1, '北海道'),
    (2, '青森県'),
    (3, '岩手県'),
    (4, '宮城県'),
    (5, '秋田県'),
    (6, '山形県'),
    (7, '福島県'),
    (8, '茨城県'),
    (9, '栃木県'),
    (10, '群馬県'),
    (11, '埼玉県'),
    (12, '千葉県'),
    (13, '東京都'),
    (14, '神奈川県'),
    (15, '新潟県'),
    (16, '富山県'),
    (17, '石川県'),
    (18, '福井県'),
    (19, '山梨県'),
    (20, '長野県'),
    (21, '岐阜県'),
    (22, '静岡県'),
    (23, '愛知県'),
    (24, '三重県'),
    (25, '滋賀県'),
    (26, '京都府'),
    (27, '大阪府'),
    (28, '兵庫県'),
    (29, '奈良県'),
    (30, '和歌山県'),
    (31, '鳥取県'),
    (32, '島根県'),
    (33, '岡山県'),
    (34, '広島県'),
    (35, '山口県'),
    (36, '徳島県'),
    (37, '香川県'),
    (38, '愛媛県'),
    (39, '高知県'),
    (40, '福岡県'),
    (41, '佐賀県'),
    (42, '長崎県'),
    (43, '熊本県'),
    (44, '大分県'),
    (45, '宮崎県'),
    (46, '鹿児島県'),
    (47, '沖縄県');

-- The insurers that this database serves.
CREATE TABLE 保険者マスタ (
    tcd integer NOT NULL,
    hcd integer NOT NULL,
    hcd8 varchar(8),
    parentcd integer,
    div integer,
    divx integer,
    tnm varchar(10),
    hnm varchar(40),
    zip varchar(8),
    add1 varchar(80),
    add2 varchar(80),
    sel integer,
    sel2 integer,
    zkm integer,
    oldkbn integer,
    oldhcd integer,
    newhcd integer,
    koukbn integer
);

GRANT SELECT, INSERT, UPDATE, DELETE ON 都道府県ﾏｽﾀ, 保険者マスタ TO kokuho;
