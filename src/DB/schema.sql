-- TY2521 schema (PostgreSQL): the tables the program reads, and its own rows.
-- Store, department and sales rows are user data: none ship.

CREATE TABLE tenpo_mst (            -- 店舗
    kaisya   integer NOT NULL,
    tenpo    integer NOT NULL,
    tenpo_nm text    NOT NULL DEFAULT '',
    PRIMARY KEY (kaisya, tenpo)
);

CREATE TABLE bumon_mst (            -- 部門
    kaisya   integer NOT NULL,
    bumon    integer NOT NULL,
    bumon_nm text    NOT NULL DEFAULT '',
    PRIMARY KEY (kaisya, bumon)
);

CREATE TABLE sname_mst (            -- その他名
    kaisya integer NOT NULL,
    main   integer NOT NULL,
    sub    bigint  NOT NULL,
    sname  text    NOT NULL DEFAULT '',
    value1 numeric NOT NULL DEFAULT 0,
    value2 numeric NOT NULL DEFAULT 0,
    PRIMARY KEY (kaisya, main, sub)
);

CREATE TABLE system_mst (           -- システム（期首月・締日 0:月末）
    kaisya integer PRIMARY KEY,
    hajime integer NOT NULL DEFAULT 1,
    sime   integer NOT NULL DEFAULT 0
);

CREATE TABLE msg_mst (              -- メッセージ
    msgno integer PRIMARY KEY,
    msg   text NOT NULL
);

-- 売上ジャーナル（テーブル34）：明細行
CREATE TABLE jnl34_m (
    s_date    integer NOT NULL,     -- yyyymmdd
    tenpo     integer NOT NULL,
    regno     integer NOT NULL,
    denp      integer NOT NULL,     -- 伝票番号
    gyotai    integer NOT NULL DEFAULT 1,
    bumon     integer NOT NULL,
    bds_bumon integer NOT NULL DEFAULT 0,
    urkeis    numeric NOT NULL DEFAULT 0,   -- 売上
    suryo     numeric NOT NULL DEFAULT 0
);

-- 売上ジャーナル（テーブル34）：テンダー行（dkubn 1:現金 … 10:釣銭）
CREATE TABLE jnl34_t (
    s_date   integer NOT NULL,
    tenpo    integer NOT NULL,
    regno    integer NOT NULL,
    denp     integer NOT NULL,
    gyotai   integer NOT NULL DEFAULT 1,
    func_kbn integer NOT NULL DEFAULT 1,
    dkubn    integer NOT NULL,
    data1    numeric NOT NULL DEFAULT 0
);

INSERT INTO msg_mst (msgno, msg) VALUES
 (15, '該当するデータがありません。'),
 (17, '入力エラーがあります。エラーを訂正してください。'),
 (20, 'ファイルの書き出しに失敗しました。'),
 (21, 'キャンセルしました。'),
 (22, 'ＣＳＶファイル（*.csv）を選択してください。'),
 (23, 'ＰＤＦファイル（*.pdf）を選択してください。'),
 (24, '印刷中です。しばらくお待ちください。'),
 (25, '印刷が終了しました。'),
 (26, 'ＣＳＶ書出し先を選択してください。'),
 (27, 'ＣＳＶ書出しが終了しました。'),
 (28, 'ＰＤＦ書出し先を選択してください。'),
 (29, 'ＰＤＦを書き出しています。'),
 (37, 'データを取得しています。しばらくお待ちください。'),
 (90, '画面定義ファイルが読めません。');

-- テンダー種別（主コード 2521、サブ 1～10、値１ 1:表示）
INSERT INTO sname_mst (kaisya, main, sub, sname, value1, value2) VALUES
 (1, 2521, 1, '現金', 1, 0),
 (1, 2521, 2, 'CH', 1, 0),
 (1, 2521, 3, '切手', 1, 0),
 (1, 2521, 4, 'その他', 1, 0),
 (1, 2521, 5, 'ｸﾚｼﾞｯﾄ', 1, 0),
 (1, 2521, 6, '商品券', 1, 0),
 (1, 2521, 7, '共通券', 1, 0),
 (1, 2521, 8, 'ﾎﾟｲﾝﾄ', 1, 0),
 (1, 2521, 9, '未収', 1, 0),
 (1, 2521, 10, '釣銭', 1, 0);

INSERT INTO system_mst (kaisya, hajime, sime) VALUES (1, 4, 0);
