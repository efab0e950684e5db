// Stand-in for the dashboard's chart renderer, which is not to be had here: draws each
// <set name=... value=...> of a chart's XML as a labelled bar.
function renderChart(div, xml) {
    var sets = xml.match(/<set\b[^>]*>/g) || [], bars = [], max = 0;
    sets.forEach(function (set) {
        var attrs = {}, re = /(\w+)='([^']*)'/g, m;
        while ((m = re.exec(set))) { attrs[m[1]] = m[2]; }
        var value = parseFloat(attrs.value) || 0;
        bars.push({ label: attrs.name || attrs.toolText || '', value: value });
        max = Math.max(max, value);
    });
    div.innerHTML = '';
    bars.forEach(function (bar) {
        var row = document.createElement('div');
        row.className = 'bar';
        row.innerHTML = '<span class="label"></span><span class="fill"></span><span class="value"></span>';
        row.children[0].textContent = bar.label;
        row.children[1].style.width = (max > 0 ? 60 * bar.value / max : 0) + '%';
        row.children[2].textContent = bar.value;
        div.appendChild(row);
    });
}
