#!/usr/bin/env python3
"""Stand-in for the shop web site that RenmeBex drives through the browser (see README).

HTTPS on 127.0.0.1:443 with a self-signed certificate; a hosts entry points the shop's host name
here and the browser is told to accept the certificate (stubs/start.sh). It serves, for the
paths FormMain opens, just the elements FormMain looks up, and does the real work: it keeps the
products it is given (POST /api/products, a JSON list) and records each product published and
the prices typed for it (GET /api/published).
Usage: shop.py CERT.pem KEY.pem [PORT]
"""
import html, json, ssl, sys, threading
from http.server import ThreadingHTTPServer, BaseHTTPRequestHandler
from urllib.parse import urlparse, parse_qs

PRODUCTS = [  # id, title, supplier id and name, sales, date listed on the site, already listed, SKUs (supply, retail)
    {"id": i, "title": t, "supplier": s, "supplierName": n, "sales": sa, "date": d, "listed": False, "batch": True, "skus": k}
    for i, t, s, n, sa, d, k in [
        (1, "陶瓷茶杯", "1001", "景德镇茶具厂", 120, "2026-11-01", [[10.0, 19.9], [12.4, 22.9]]),
        (2, "玻璃茶壶", "1001", "景德镇茶具厂", 80, "2026-11-05", [[25.0, 45.0]]),
        (3, "竹制茶盘", "1001", "景德镇茶具厂", 45, "2026-11-09", [[40.0, 69.0]]),
        (4, "紫砂茶杯", "1002", "宜兴紫砂坊", 300, "2026-10-20", [[18.0, 29.0]]),
        (5, "茶叶罐", "1002", "宜兴紫砂坊", 60, "2026-11-12", [[8.8, 15.0]]),
    ]]
PUBLISHED = []
LOCK = threading.Lock()

PAGE = """<!DOCTYPE html><html><head><meta charset="utf-8"><title>{title}</title>
<style>body{{font:14px sans-serif;margin:20px}} button{{margin:4px}} .card{{border:1px solid #ccc;margin:6px;padding:6px}}
li{{display:inline-block;margin:0 6px}} td,th{{border:1px solid #ccc;padding:4px}}</style></head><body>{body}</body></html>"""
NOTICE = '<div id="notice">新功能上线 <button type="button" onclick="this.parentNode.remove()"><span>我知道了</span></button></div>'

LIST = NOTICE + """<h3>{title}</h3><input id="SearchKey" placeholder="搜索商品">
<button type="button" onclick="sortBy('sales',-1)"><span>销量</span></button><button type="button" onclick="sortBy('price',1)"><span>价格</span></button>
<button type="button" onclick="sortBy('date',-1)"><span>上架时间</span></button>
<div id="card_list_scroll_container"></div><ul class="auxo-pagination" id="pager"></ul>
<script>
var all = {products}, kw = '', page = 1, each = 4, field = '', order = 1;
document.getElementById('SearchKey').onkeydown = function (e) {{ if (e.key === 'Enter') {{ kw = this.value; page = 1; render(); }} }};
function sortBy(f, first) {{ order = (field === f) ? -order : first; field = f; render(); }}
function render() {{
  var list = all.filter(function (p) {{ return p.title.indexOf(kw) >= 0; }});
  list.forEach(function (p) {{ p.price = Math.min.apply(null, p.skus.map(function (s) {{ return s[0]; }})); }});
  if (field) list.sort(function (a, b) {{ return (a[field] > b[field] ? 1 : a[field] < b[field] ? -1 : 0) * order; }});
  var pages = Math.max(1, Math.ceil(list.length / each)), h = '';
  list.slice((page - 1) * each, page * each).forEach(function (p) {{
    h += '<div class="card"><div class="title">' + p.title + '</div><div>供货价 ' + p.price + '</div><div class="ops">' +
      '<button type="button" onclick="window.open(\\'/ffa/distribution-selected/product?id=' + p.id + '\\', \\'_blank\\')"><span>去铺货</span></button>' +
      (p.listed ? '<button type="button"><span>取消收藏</span></button>' : '') + '</div></div>';
  }});
  document.getElementById('card_list_scroll_container').innerHTML = h;
  h = '<li class="auxo-pagination-total-text">共 ' + list.length + ' 个</li>';
  for (var i = 1; i <= pages; i++) h += '<li class="auxo-pagination-item auxo-pagination-item-' + i + '" title="' + i + '">' + i + '</li>';
  h += '<li class="auxo-pagination-options"><div><div class="auxo-select-selector"><span class="auxo-select-selection-item">' + each +
    ' 条/页</span></div><div class="auxo-pagination-options-quick-jumper"><input type="text"></div></div></li>';
  document.getElementById('pager').innerHTML = h;
  document.querySelector('.auxo-pagination-options-quick-jumper input').onkeydown = function (e) {{
    if (e.key === 'Enter') {{ page = Math.min(pages, Math.max(1, parseInt(this.value) || 1)); render(); }}
  }};
}}
render();
</script>"""

SEARCH = NOTICE + """<div class="auxo-tabs-tab"><div role="tab"><span>商品</span></div></div>
<div class="auxo-tabs-tab"><div role="tab" onclick="document.getElementById('shops').style.display='block'"><span>店铺</span></div></div>
<div id="shops" style="display:none">{shops}</div>"""
SHOP = """<div class="card">{name} <button type="button" onclick="window.open('/ffa/distribution-selected/shopDetail?from=no_from-shopDetail&supplierId={id}', '_blank')"><span>进店</span></button></div>"""

PRODUCT = """<h3>{title}</h3><button type="button" onclick="document.getElementById('create').style.display='inline-block'"><span>立即铺货</span></button>
<button type="button" id="create" style="display:none" onclick="window.open('/ffa/g/create?id={id}', '_blank')"><span>新建商品</span></button>"""

CREATE = """<h3>{title}</h3><div role="tablist"><div id="rc-tabs-0-tab-价格库存" role="tab" onclick="document.getElementById('panel').style.display='block'">价格库存</div></div>
<div id="panel" style="display:none">{batch}
<table><tr><th class="attr-column-field_supply_price">供货价</th><th class="attr-column-field_retail_price">建议零售价</th><th>售价</th></tr>{rows}</table></div>
<button type="button" onclick="ask()"><span>发布商品</span></button><div id="result"></div>
<script>
var mode = '';
function inputs() {{ return Array.prototype.slice.call(document.querySelectorAll('input.ecom-g-input-number-input')); }}
function batch() {{
  var p = parseFloat(document.querySelector('input[placeholder="加价比例"]').value);
  inputs().forEach(function (input) {{
    var s = parseFloat(input.getAttribute('data-supply')), r = parseFloat(input.getAttribute('data-retail'));
    input.value = mode === 'percent' ? String(Math.round(s * (1 + p / 100) * 100) / 100) : mode === 'retail' ? String(r) : input.value;
  }});
}}
function ask() {{
  document.getElementById('result').innerHTML = '<div><div id="rcDialogTitle0">价格提示</div>' +
    '<button type="button" onclick="publish()"><div><div>不修改，继续发布</div></div></button></div>';
}}
function publish() {{
  var x = new XMLHttpRequest();
  x.open('POST', '/api/publish');
  x.onload = function () {{ document.getElementById('result').innerHTML = '<div>商品提交成功</div>'; }};
  x.send(JSON.stringify({{ id: {id}, prices: inputs().map(function (i) {{ return i.value; }}) }}));
}}
</script>"""
BATCH = """<span title="自定义价格" onclick="document.getElementById('opts').style.display='block'">自定义价格</span>
<div id="opts" style="display:none"><div label="按供货价加价" onclick="mode='percent'">按供货价加价</div>
<div label="填入建议零售价" onclick="mode='retail'">填入建议零售价</div>
<input placeholder="加价比例"><button type="button" onclick="batch()"><span>批量设置</span></button></div>"""
ROW = """<tr><td class="attr-column-field_supply_price">{0}</td><td class="attr-column-field_retail_price">{1}</td>
<td><input class="ecom-g-input-number-input" data-supply="{0}" data-retail="{1}"></td></tr>"""


class Shop(BaseHTTPRequestHandler):
    def send(self, body, kind="text/html; charset=utf-8", code=200):
        data = body.encode("utf-8")
        self.send_response(code)
        self.send_header("Content-Type", kind)
        self.send_header("Content-Length", str(len(data)))
        self.end_headers()
        self.wfile.write(data)

    def page(self, title, body):
        self.send(PAGE.format(title=html.escape(title), body=body))

    def do_GET(self):
        url = urlparse(self.path)
        q = {k: v[0] for k, v in parse_qs(url.query).items()}
        with LOCK:
            products = [dict(p) for p in PRODUCTS]
            published = list(PUBLISHED)
        product = next((p for p in products if str(p["id"]) == q.get("id")), None)
        if url.path == "/login/common":
            self.page("抖店 登录", '<h3>抖店 登录</h3><div class="login-switcher--cell" onclick="this.textContent=\'扫码登录\'">密码登录</div>')
        elif url.path in ("/ffa/distribution-selected/", "/ffa/distribution-selected/shopDetail"):
            supplier = q.get("supplierId")
            shown = [p for p in products if supplier is None or p["supplier"] == supplier]
            self.page("源头好货", LIST.format(title=html.escape(shown[0]["supplierName"] if supplier and shown else "源头好货"),
                                          products=json.dumps(shown, ensure_ascii=False)))
        elif url.path == "/ffa/distribution-selected/search":
            key = q.get("searchKey", "")
            shops = {p["supplier"]: p["supplierName"] for p in products if key and key in p["supplierName"]}
            self.page("搜索", SEARCH.format(shops="".join(SHOP.format(id=i, name=html.escape(n)) for i, n in shops.items())))
        elif url.path == "/ffa/distribution-selected/product" and product:
            self.page(product["title"], PRODUCT.format(title=html.escape(product["title"]), id=product["id"]))
        elif url.path == "/ffa/g/create" and product:
            rows = "".join(ROW.format(s, r) for s, r in product["skus"])
            self.page("新建商品", CREATE.format(title=html.escape(product["title"]), id=product["id"],
                                            batch=BATCH if product.get("batch", True) else "", rows=rows))
        elif url.path == "/api/published":
            self.send(json.dumps(published, ensure_ascii=False), "application/json")
        else:
            self.send("not found", "text/plain", 404)

    def do_POST(self):
        body = json.loads(self.rfile.read(int(self.headers.get("Content-Length", 0))) or b"null")
        with LOCK:
            if self.path == "/api/products":
                PRODUCTS[:] = body
                PUBLISHED.clear()
            elif self.path == "/api/publish":
                product = next(p for p in PRODUCTS if p["id"] == body["id"])
                product["listed"] = True
                PUBLISHED.append({"id": product["id"], "title": product["title"], "prices": body["prices"]})
        self.send("ok", "text/plain")

    def log_message(self, *args):
        pass


if __name__ == "__main__":
    server = ThreadingHTTPServer(("127.0.0.1", int(sys.argv[3]) if len(sys.argv) > 3 else 443), Shop)
    context = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
    context.load_cert_chain(sys.argv[1], sys.argv[2])
    server.socket = context.wrap_socket(server.socket, server_side=True)
    server.serve_forever()
